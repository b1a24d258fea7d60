' Lists QR Code versions 1 to 40 after vrAuto. Because vrAuto is 0, each member's value equals its
' version number; for example, vr7 is 7.
Namespace Barcode.QRCode
Public Enum enumVersion
    ''' <summary>
    ''' Automatically select the version.
    ''' </summary>
    vrAuto
    vr1
    vr2
    vr3
    vr4
    vr5
    vr6
    vr7
    vr8
    vr9
    vr10
    vr11
    vr12
    vr13
    vr14
    vr15
    vr16
    vr17
    vr18
    vr19
    vr20
    vr21
    vr22
    vr23
    vr24
    vr25
    vr26
    vr27
    vr28
    vr29
    vr30
    vr31
    vr32
    vr33
    vr34
    vr35
    vr36
    vr37
    vr38
    vr39
    vr40
End Enum
End Namespace
