' Renders an ASP.NET server control that writes markup for embedding a media file through one of
' the "WMP", "Flash" or "Real" player branches, or as plain text. Its settings live in
' ViewState-backed properties. At render time, SetBrowserPlayerVersion turns PlayerType into the
' shared fields c_Player and c_VersionNum and records whether the browser reports ActiveX support.
' Render then calls GetPlayerCodeIe, which builds OBJECT/PARAM markup, or GetPlayerCodeNs, which
' builds EMBED attributes; each branch chains small string builders that read those shared fields
' and the properties. For Automatic, either builder calls GetAutoPlayer, which picks a concrete
' player from MediaUrl's extension and calls back into the same builder.
Imports System.IO
Imports System.Text
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Configuration
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace Web.UI.MediaObjects
''' <summary>
''' As a naming container, the control produces its output only from the Render override below, so
''' no WebControl wrapper tag or base style attributes are written around the player markup.
''' </summary>
<ToolboxData("<{0}:WebPlayer runat=server></{0}:WebPlayer>"), Designer(GetType(VBTrainWebPlayerDesigner)), ToolboxBitmap(GetType(WebControl), "Ico.WebPlayer.bmp"), _
    DefaultProperty("mediaUrl")> Public Class WebPlayer : Inherits WebControl : Implements INamingContainer
    ''' <summary>
    ''' Fallback pixel height, used by the constructor and by DetermineHeight when Height is zero.
    ''' </summary>
    Dim c_Height As Integer = 240
    ''' <summary>
    ''' Fallback pixel width, used the same way by the constructor and by DetermineWidth.
    ''' </summary>
    Dim c_Width As Integer = 320
    Dim c_VisibleSetting As Boolean = true

    ''' <summary>
    ''' Holds the resolved branch: "Automatic", "WMP", "Flash", "Real" or "TextOnly".
    ''' SetBrowserPlayerVersion sets it, and GetAutoPlayer overwrites it for Automatic. The
    ''' GetPlayerCode switches and DetermineHeight read it, so it must be set before any markup
    ''' builder runs.
    ''' </summary>
    Dim c_Player As String
    Dim c_PlayerName As String
    ''' <summary>
    ''' Version picked alongside c_Player (1, 5, 6 or 7). The WMP builders branch on 6 versus 7 for
    ''' class id, media parameter name, volume scale and control mode. GetIeFlash_Codebaseline
    ''' branches on 5, 6 and 7.
    ''' </summary>
    Dim c_VersionNum As Integer
    Dim c_BackgroundColor As Color = Color.White
    ''' <summary>
    ''' True when the requesting browser reports ActiveX support; Render uses it to choose OBJECT
    ''' markup over EMBED markup.
    ''' </summary>
    Dim c_BrowserIsIe As Boolean

    ''' <summary>
    ''' Placed before each parameter and tag so the emitted markup has one item per line; it is also
    ''' the pair that text mode replaces with webCr.
    ''' </summary>
    Private Const cr as string = ControlChars.CrLf
    Private Const tab as string = ControlChars.tab
    Private Const quote as string = ControlChars.quote
    Private Const webCr as string = "<br>"

    Private Const c_AutoStart As Boolean = True
    Private Const c_demoVersion As Boolean = True
    Private Const c_DisplayTextMode As DisplayTextModeEnum = DisplayTextModeEnum.Text
    ''' <summary>
    ''' Each extension list is comma-delimited with commas at both ends, so a lookup token such as
    ''' ",mp," from GetLookupExtension cannot match inside ",mp3," and only whole entries count.
    ''' </summary>
    Private Const c_FlashTypes As String = ",swf,"
    ''' <summary>
    ''' Extensions for the "WMP" branch. GetAutoPlayer checks this list after the Flash list and
    ''' before the Real list, so an extension found here and in the Real list, such as mp3 or avi,
    ''' goes to "WMP" under Automatic.
    ''' </summary>
    Private Const c_MediaPlayerTypes As String = ",asf,asx,wax,wma,wmv,wvx,wmp,wmx " & _
            ",avi,mpg,mpeg,m1v,mp2,mp3,mpa,mpe,mpv2,m3u,mid,midi,rmi,aif,aifc,aiff " & _
            ",au,snd " & _
            ",wav,cda,ivf,wmz,wms,"

    Private Const c_PlayerType As TypeOfPlayer = TypeOfPlayer.Automatic
    Private Const c_PlayerVersion As VersionOfAutoPlayer = VersionOfAutoPlayer.Newest
    ''' <summary>
    ''' Extensions for the "Real" branch. Under Automatic it is reached only for extensions absent
    ''' from the Flash and WMP lists, for example ra or rm.
    ''' </summary>
    Private Const c_RealG2OrNewerTypes As String = ",aa,acp,aif,aiff,au,avi" & _
            ",bhiv" & _
            ",camv" & _
                        ",cda" & _
            ",la1,lar,lavs,lks,lmsff,lqt" & _
            ",m1v,m2v,m3u,mid,midi,mnd,mns,mp1,mp2,mp3,mpa,mpe,mpeg,mpg,mpga,mps,mpv" & _
            ",obv" & _
            ",pls,pw3,pwc" & _
            ",r1m,r3t,r3t,ra,ram,rec,rf,rjs,rjt,rm,rmi,rmj,rmm,rmp,rms,rmvb,rmx,rnx,rob,rp,rpm,rsml,rt" & _
            ",rv" & _
            ",sdp,smi,smil,ssm" & _
            ",vcd,vob,vpg" & _
            ",wav,wbs,wgs" & _
            ",xpl," & _
                    ""

    Private Const c_ShowControls As Boolean = True
    Private Const c_ShowDisplayScreen As Boolean = True
    ''' <summary>
    ''' Default volume, shared by the Volume property's DefaultValue attribute and its getter when
    ''' ViewState has no entry.
    ''' </summary>
    Private Const c_Volume As Integer = 50


#Region "public properties"
    ''' <summary>
    ''' Text makes the text-only builders HTML-encode DisplayText and turn CRLF pairs into line
    ''' breaks; HTML writes DisplayText as it is.
    ''' </summary>
    Public  Enum DisplayTextModeEnum
        HTML
        Text
    End Enum

    ''' <summary>
    ''' SetBrowserPlayerVersion maps each value to a c_Player string and a c_VersionNum, for example
    ''' Flash_Player_Newer to "Flash" and 7, and Windows_Media_Player_6 to "WMP" and 6.
    ''' </summary>
    Public  Enum TypeOfPlayer
        Automatic
        Windows_Media_Player_6
        Windows_Media_Player_7or9
        Flash_Player_5
        Flash_Player_6_mx
        Flash_Player_Newer
        Real_Player_G2_or_Newer
        TextOnly
    End Enum

    ''' <summary>
    ''' Consulted only under Automatic: GetAutoPlayer takes version 5 or 6 for Flash and 6 or 7 for
    ''' WMP from it.
    ''' </summary>
    Public  Enum VersionOfAutoPlayer
        Newest
        Oldest
    End Enum

    <Description("Applies to WMP, Flash, and RealPlayer. When true, the player will start as soon as the file is loaded."), _
    category("_MimeVex.Web.UI( Behavior )"), _
    DefaultValue(True)>  Public Property AutoStart As Boolean
        Get
            ' Stores the default on first read so later reads return the stored entry; most
            ' getters below follow the same pattern.
            If IsNothing(ViewState("AutoStart")) Then
                ViewState("AutoStart") = True
            End If
            Return CType(ViewState("AutoStart"), Boolean)
        End Get
        Set
            ViewState("AutoStart") = Value
        End Set
    End Property


    <Description("Applies to Flash. Specifies the background color."), _
        Category("_MimeVex.Web.UI( Appearance )"), _
        DefaultValue(GetType(System.Drawing.Color), "White")> _
    Public Property BackgroundColor() As Color
        Get
            ' Returns Color.Empty when no color was assigned. The markup builders test
            ' ViewState("BackgroundColor") directly to choose between transparent mode and an
            ' explicit hex color.
            If IsNothing(ViewState("BackgroundColor")) Then
                Return Color.Empty
            Else
                Return CType(ViewState("BackgroundColor"), System.Drawing.Color)
            End If
        End Get
        Set(ByVal Value As Color)
            ViewState("BackgroundColor") = Value
        End Set
    End Property

    <Description("Applies to WMP, Flash, and RealPlayer. Specifies the text to display if PlayerType is set to TextOnly."), _
        Category("__MimeVex.Web.UI( Player )"), _
        DefaultValue("") > _
    Public Property DisplayText As String
        Get
            ' Seeding an empty string means the getter never returns Nothing to the text-only
            ' builders.
            If IsNothing(ViewState("DisplayText")) Then ViewState("DisplayText") = ""
            Return CType(ViewState("DisplayText"), String)
        End Get
        Set
            ViewState("DisplayText") = value
        End Set
    End Property


    <Description("Applies to WMP, Flash, and RealPlayer. Specifies whether the DisplayText property is treated as text or HTML."), _
        Category("__MimeVex.Web.UI( Player )"), _
        DefaultValue(GetType(DisplayTextModeEnum), "Text")> Public Property DisplayTextMode As DisplayTextModeEnum
        Get
            If IsNothing(viewstate("DisplayTextMode")) Then ViewState("DisplayTextMode") = DisplayTextModeEnum.Text
            Return CType(ViewState("DisplayTextMode"), DisplayTextModeEnum)
        End Get
        Set
            ViewState("DisplayTextMode") = Value
        End Set
    End Property


    <Description("Applies to WMP (Version 6) and RealPlayer. When True, the player will show an animated logo before the first frame of a video clip."), _
        Category("_MimeVex.Web.UI( Appearance )"), _
        DefaultValue(False)> Public Property HasLogo As Boolean
        Get
            ' No default is stored; CType(Nothing, Boolean) gives False, which matches the
            ' DefaultValue attribute. HasMenu, StretchToFit and WillLoop read the same way.
            Return CType(ViewState("HasLogo"), Boolean)
        End Get
        Set
            ViewState("HasLogo") = Value
        End Set
    End Property


    <Description("Applies to WMP and Flash. If True, a full right-click menu will appear. If False, either none (WMP) or the shortest possible right click menu (Flash) will appear."), _
        Category("_MimeVex.Web.UI( Features )"), _
        DefaultValue(False)> Public Property HasMenu As Boolean
        Get
            Return CType(ViewState("HasMenu"), Boolean)
        End Get
        Set
            ViewState("HasMenu") = Value
        End Set
    End Property

    <Description("Applies to WMP, Flash, and RealPlayer. Specifies the file to play. You may include a full or relative path."), _
        Category("__MimeVex.Web.UI( Player )"), _
        DefaultValue(""), _
        Editor(GetType(VBTrainFileReferenceEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property MediaUrl As String
        Get
            If IsNothing(ViewState("MediaUrl")) Then ViewState("MediaUrl") = ""
            Return CType(ViewState("MediaUrl"), String)
        End Get
        Set
            ' The stored value is normalized by GetMediaUrl, so reading MediaUrl back can differ
            ' from what was assigned: "\clips\a.wmv" reads back as "clips/a.wmv". Assigning
            ' Nothing fails inside GetMediaUrl, which calls IndexOf on the value.
            ViewState("MediaUrl") = GetMediaUrl(value)
        End Set
    End Property


    <Description("Applies to WMP, Flash, and RealPlayer. The player to use. The 'Automatic' setting has the player choose based on the file type chosen in the mediaURL."), _
        Category("__MimeVex.Web.UI( Player )"), _
        DefaultValue(GetType(TypeOfPlayer), "Automatic")> Public Property PlayerType As TypeOfPlayer
        Get
            If IsNothing(ViewState("PlayerType")) Then ViewState("PlayerType") = TypeOfPlayer.Automatic
            Return CType(ViewState("PlayerType"), TypeOfPlayer)
        End Get
        Set
            ViewState("PlayerType") = Value
        End Set
    End Property


    <Description("Applies to WMP, Flash, and RealPlayer. If using Automatic PlayerType, this property specifies  whether to use the newest or oldest version of the player supported by this control."), _
        Category("__MimeVex.Web.UI( Player )"), _
        DefaultValue(GetType(VersionOfAutoPlayer), "Newest")> Public Property PlayerVersion As VersionOfAutoPlayer
        Get
            If IsNothing(ViewState("PlayerVersion")) Then ViewState("PlayerVersion") = VersionOfAutoPlayer.Newest
            Return CType(ViewState("PlayerVersion"), VersionOfAutoPlayer)
        End Get
        Set
            ViewState("PlayerVersion") = Value
        End Set
    End Property


    ''' <summary>
    ''' ShowControls feeds the WMP and Real builders; for WMP versions other than 7 it also passes
    ''' through DetermineShowControls, which reports False when the control is not visible.
    ''' </summary>
    <Description("Applies to WMP and RealPlayer. Determines whether controls such as 'Play' and 'Rewind' are visible to the user."), _
        Category("_MimeVex.Web.UI( Features )"), _
        DefaultValue(True)> Public Property ShowControls As Boolean
        Get
            If IsNothing(ViewState("ShowControls")) Then ViewState("ShowControls") = True
            Return CType(ViewState("ShowControls"), Boolean)
        End Get
        Set
            ViewState("ShowControls") = Value
        End Set
    End Property


    <Description("Applies to WMP and RealPlayer. Determines whether the video or audio visualizations screen is visible."), _
        Category("_MimeVex.Web.UI( Features )"), _
        DefaultValue(True)> Public Property ShowDisplayScreen As Boolean
        Get
            ' False shrinks every non-Flash player to a 40-pixel strip in DetermineHeight and
            ' removes imagewindow from the Real Controls value when controls are shown.
            If IsNothing(ViewState("ShowDisplayScreen")) Then ViewState("ShowDisplayScreen") = True
            Return CType(ViewState("ShowDisplayScreen"), Boolean)
        End Get
        Set
            ViewState("ShowDisplayScreen") = Value
        End Set
    End Property

    <Description("Applies to WMP, RealPlayer and Flash. Specifies whether the video will resize itself to fit in the player’s window."), _
    Category("_MimeVex.Web.UI( Appearance )"), _
    DefaultValue(False)> Public Property StretchToFit As Boolean
        Get
            ' Becomes the Flash SCALE value ("exactfit" or "showall"), the Real CENTER and
            ' MAINTAINASPECT pair, and a WMP StretchToFit parameter.
            Return CType(ViewState("StretchToFit"), Boolean)
        End Get
        Set
            ViewState("StretchToFit") = Value
        End Set
    End Property


    <Description("Applies to WMP. An integer from 0 to 100 representing the volume. 0 is completely off. 100 is maximum volume."), _
        Category("_MimeVex.Web.UI( Features )"), _
        DefaultValue(c_Volume)> Public Property Volume As integer
        Get
            If IsNothing(ViewState("Volume")) Then ViewState("Volume") = c_Volume
            Return CType(ViewState("Volume"), Integer)
        End Get
        Set
            ' Clamps on assignment, so 150 is stored as 100 and -5 as 0, and the getter never has
            ' to range-check.
            If value < 0 Then
                ViewState("Volume") = 0
            ElseIf Value>100 Then
                ViewState("Volume") = 100
            Else
                 ViewState("Volume") = value
            End If
        End Set
    End Property


    <Description("Applies to WMP and Flash. Determines if the media returns to the beginning and restarts when it has played to the end."), _
        Category("_MimeVex.Web.UI( Behavior )"), _
        DefaultValue(False)> Public Property WillLoop As Boolean
        Get
            ' The WMP IE path writes playcount 999 only when this is true, while the WMP EMBED
            ' path always writes 999 or 1; Flash and Real receive it as a Loop value.
            Return CType(ViewState("WillLoop"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("WillLoop") = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' When no HTTP context is available, as happens outside a request, width and height start at
    ''' 320 by 240 pixels. During a request they stay unset, and DetermineWidth and DetermineHeight
    ''' supply the same fallbacks at render time.
    ''' </summary>
    Public Sub New()
        If IsNothing(Context) Then
            Me.Width = Unit.Pixel(c_Width)
            Me.Height = Unit.Pixel(c_Height)
        End If
    End Sub

    ''' <summary>
    ''' Reports whether an extension suits a player type; fileExtension falls back to MediaUrl's
    ''' extension when omitted. Automatic and TextOnly accept anything, and the other types test the
    ''' comma-wrapped token against their list. For example, "clip.swf" with Flash_Player_5 gives
    ''' True, and with Real_Player_G2_or_Newer it gives False.
    ''' </summary>
    Public Function CheckFileType(Optional ByVal fileExtension As String = Nothing, Optional ByVal playerType As WebPlayer.TypeOfPlayer = Nothing) As Boolean
        Dim lookupExtension As String
        Dim returnValue As Boolean = False
        Dim useThisPlayerType As WebPlayer.TypeOfPlayer

        ' Both a bare extension such as "swf" and a path such as "media/a.swf" work here, because
        ' GetLookupExtension keeps only the text after the last period.
        If IsNothing(fileExtension) Then
            lookupExtension = GetLookupExtension(MediaUrl)
        Else
            lookupExtension = GetLookupExtension(fileExtension)
        End If

        If IsNothing(playerType) Then
            useThisPlayerType = Me.PlayerType
        Else
            useThisPlayerType =playerType
        End If

        select case  useThisPlayerType
            case TypeOfPlayer.Automatic
                return True
            case TypeOfPlayer.Windows_Media_Player_6, TypeOfPlayer.Windows_Media_Player_7or9
                Return c_MediaPlayerTypes.IndexOf(lookupExtension) > -1
            case TypeOfPlayer.Flash_Player_5, TypeOfPlayer.Flash_Player_6_mx, TypeOfPlayer.Flash_Player_Newer
                Return c_FlashTypes.IndexOf(lookupExtension) > -1
            case TypeOfPlayer.Real_Player_G2_or_Newer
                Return c_RealG2OrNewerTypes.IndexOf(lookupExtension) > - 1
            case TypeOfPlayer.TextOnly
                Return True
        end select

        ' Reached only for a value outside the enum, and then returns False.
        return returnValue
    End Function

    ''' <summary>
    ''' Formats as six uppercase hex digits with no leading '#', ignoring the alpha channel; for
    ''' example, red 255, green 165, blue 0 becomes "FFA500".
    ''' </summary>
    Private Function ConvertColorToHex(ByVal colorId As Color) As String
        Dim rHex As String
        Dim gHex As String
        Dim bHex As String
        Dim r As Byte = colorId.R
        Dim g As Byte = colorId.G
        Dim b As Byte = colorId.B

        rHex = r.ToString("X2")
        gHex = g.ToString("X2")
        bHex = b.ToString("X2")
        Return rHex & gHex & bHex
    End Function

    ''' <summary>
    ''' Order matters. Invisibility wins with 0; then a hidden display screen on any non-Flash
    ''' player gives 40; then a zero Height falls back to 240; otherwise Height is converted with
    ''' CInt. Because c_Player is read here, the result depends on SetBrowserPlayerVersion or
    ''' GetAutoPlayer having already run.
    ''' </summary>
    Private Function DetermineHeight() As Integer
        If NOT Me.Visible Then Return 0
        If NOT showDisplayScreen And Not (c_Player = "Flash") Then Return 40
        If Height.Value = 0 OrElse NOT IsNumeric(Height.Value) Then Return c_Height
        Return CInt(Height.Value)
    End Function

    ''' <summary>
    ''' Used only for the showControls parameter on WMP versions other than 7; an invisible control
    ''' reports False whatever ShowControls says.
    ''' </summary>
    Private Function DetermineShowControls(ByVal showControlsSetting As Boolean) As Boolean
        Dim returnValue As Boolean = showControlsSetting

        If NOT me.Visible Then returnValue = False

        return returnValue
    End Function


    ''' <summary>
    ''' Returns 0 when invisible and 320 when Width is unset (its Value is 0); otherwise it converts
    ''' Width.Value with CInt, and the unit type is not consulted.
    ''' </summary>
    Private Function DetermineWidth() As Integer
        If NOT Me.Visible Then Return 0
        If Width.Value = 0 OrElse NOT IsNumeric(Width.Value) Then Return c_Width
        Return CInt(Width.Value)
    End Function

    ''' <summary>
    ''' Resolves Automatic into a concrete branch by testing MediaUrl's extension against the Flash,
    ''' WMP and Real lists in that order, then calls the matching code builder. Because c_Player is
    ''' no longer "Automatic" when that builder runs again, the recursion from GetPlayerCodeIe or
    ''' GetPlayerCodeNs stops after one level.
    ''' </summary>
    Public Function GetAutoPlayer(ByVal browser As String) As String
        Dim lookupExtension As String

        lookupExtension = GetLookupExtension(MediaUrl)

        If c_FlashTypes.IndexOf(lookupExtension) > -1 Then
            c_Player = "Flash"
            ' Oldest picks 5 and Newest picks 6, so version 7 is reached only through an explicit
            ' Flash_Player_Newer.
            if PlayerVersion = VersionOfAutoPlayer.Oldest then
                c_VersionNum = 5
            Else
                c_VersionNum = 6
            End If
        ElseIf c_MediaPlayerTypes.IndexOf(lookupExtension) > -1 Then
            c_Player = "WMP"
            If PlayerVersion = VersionOfAutoPlayer.Oldest Then
                c_VersionNum = 6
            Else
                c_VersionNum = 7
            End If
        ElseIf c_RealG2OrNewerTypes.IndexOf(lookupExtension) > -1 Then
            ' The Real branch leaves c_VersionNum as it was (1 when arriving from Automatic); the
            ' Real builders never read it.
            c_Player = "Real"
        Else
            ' An empty MediaUrl yields ",,", which matches none of the lists, so it ends up here
            ' along with any unlisted extension.
            c_Player = "WMP"
            If PlayerVersion = VersionOfAutoPlayer.Oldest Then
                c_VersionNum = 6
            Else
                c_VersionNum = 7
            End If
        End If

        ' Only the exact lowercase "ie" selects OBJECT markup; any other string, including the
        ' "Ns" passed by GetPlayerCodeNs, selects EMBED markup.
        If browser = "ie" Then
            Return GetPlayerCodeIe()
        Else
            Return GetPlayerCodeNs()
        End If
    End Function


    ''' <summary>
    ''' Returns an empty string, so appending it after the WMP OBJECT tag adds nothing.
    ''' </summary>
    Private Function GetDemoText() As String
        dim demoText as string = ""

        Return demoText
    End Function
    Private Function GetFlashScaleSetting() As String
        If StretchToFit Then Return "exactfit"
        Return "showall"
    End Function

    ''' <summary>
    ''' Opens the Flash OBJECT tag with the id and name (only when the control has an ID), the
    ''' inline style, the fixed class id and a codebase chosen by c_VersionNum. The tag stays open
    ''' until GetFlashText_Ie_Part2 closes it, so the two must be emitted together and in that
    ''' order.
    ''' </summary>
    Private Function GetFlashText_Ie_Part1() As String
        Dim resultString As New StringBuilder
        Dim nameSettings As String = GetNameSettings()
        Dim positionSettings As String = GetPositionSettings()
        Dim codebaseLine As String = GetIeFlash_Codebaseline()

        With resultString
            .Append(cr)
            .Append("<OBJECT ")
            .Append(nameSettings)
            .Append(positionSettings)
            .Append("classid = clsid:D27CDB6E-AE6D-11cf-96B8-444553540000")
            .Append(" VIEWASTEXT ")
            .Append(codebaseLine)
            .Append(">")
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Writes the Flash PARAM elements and closes the OBJECT. An unset BackgroundColor gives an
    ''' empty BGCOLOR with transparent WMode; an assigned one gives its hex value with window mode.
    ''' </summary>
    Private Function GetFlashText_Ie_Part2() As String
        Dim resultString As New StringBuilder
        Dim scaleSetting As String = GetFlashScaleSetting

        With resultString
            .Append(GetIEParamString("movie", MakeFullURL(MediaUrl)))
            ' CType of a Boolean to String gives "True" or "False"; every boolean parameter in
            ' this class is written in that form.
            .Append(GetIEParamString("Play", CType(AutoStart, String)))
            .Append(GetIEParamString("Loop", CType(WillLoop, String)))

            ' Tests whether a color was ever assigned rather than its value, so an explicitly
            ' assigned Color.Empty still takes the Else branch and renders "000000".
            If IsNothing(ViewState("BackgroundColor")) Then
                .Append(GetIEParamString("BGCOLOR", ""))
                .Append(GetIEParamString("WMode", "Transparent"))
            Else
                .Append(GetIEParamString("BGCOLOR", ConvertColorToHex(BackgroundColor)))
                .Append(GetIEParamString("wmode", "window"))
            End If

            .Append(GetIEParamString("SCALE", scaleSetting))
            .Append(GetIEParamString("Menu", CType(HasMenu, String)))
            .Append(GetIEParamString("quality", "high"))
            .Append("</OBJECT>")
            .Append(cr)
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' EMBED version for browsers without ActiveX. Everything is an attribute on one self-contained
    ''' EMBED, with size given both in the style attribute and as Width and Height attributes;
    ''' GetPlayerCodeNs wraps it in its positioned div.
    ''' </summary>
    Private Function GetFlashText_Ns_Part1() As String
        Dim resultString As New StringBuilder
        Dim positionSettings As String = GetPositionSettings()
        Dim codebaseLine As String = GetIeFlash_Codebaseline()
        Dim scaleSetting As String = GetFlashScaleSetting

        With resultString
            .Append(cr)
            .Append("<EMBED TYPE='application/x-shockwave-flash' PLUGINSPAGE='http://www.macromedia.com/go/getflashplayer' ")
            .Append(positionSettings)
            .Append(GetNSParamString("src", MakeFullURL(MediaUrl)))
            .Append(GetNSParamString("Play", CType(AutoStart, String)))
            .Append(GetNSParamString("Width", CType(DetermineWidth, String)))
            .Append(GetNSParamString("Height", CType(DetermineHeight, String)))
            .Append(GetNSParamString("Loop", CType(WillLoop, String)))

            If IsNothing(ViewState("BackgroundColor")) Then
                .Append(GetNSParamString("BGCOLOR", ""))
                .Append(GetNSParamString("WMode", "Transparent"))
            Else
                .Append(GetNSParamString("BGCOLOR", ConvertColorToHex(BackgroundColor)))
                .Append(GetNSParamString("wmode", "window"))
            End If

            .Append(GetNSParamString("SCALE", scaleSetting))
            .Append(GetNSParamString("Menu", CType(HasMenu, String)))
            .Append(GetNSParamString("quality", "high"))
            .Append("></EMBED>")
            .Append(cr)
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Returns a codebase attribute for c_VersionNum 5, 6 or 7 and an empty string for any other
    ''' value, so any other version yields an OBJECT with no codebase.
    ''' </summary>
    Private Function GetIeFlash_Codebaseline() As String
        Dim returnValue As String = ""
        Select Case c_VersionNum
            Case 5
                Return "codebase = 'http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=5,0,0,0'"
            Case 6
                Return "codebase = 'http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,0,0'"
            Case 7
                Return "codebase = 'http://fpdownload.macromedia.com/pub/shockwave/cabs/flash/swflash.cab'"
        End Select
        Return returnValue
    End Function

    ''' <summary>
    ''' Produces one PARAM element on its own line, so ("Loop", "False") gives &lt;PARAM NAME='Loop'
    ''' VALUE='False'&gt;. The value is inserted as given, so callers pass text already in final
    ''' form.
    ''' </summary>
    Private Function GetIEParamString(ByVal paramName As String, ByVal paramValue As String) As String
        Dim resultString As New StringBuilder

        With resultString
            .Append(cr)
            .Append("<PARAM NAME='")
            .Append(paramName)
            .Append("' VALUE='")
            .Append(paramValue)
            .Append("'>")
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Version 6 gets the first class id; every other version, including 7, gets the second.
    ''' </summary>
    Private Function GetIeWmp_ClassID() As String
        If c_VersionNum = 6 Then
            Return "clsid:22D6F312-B0F6-11D0-94AB-0080C74C7E95"
        Else
            Return "clsid:6BF52A52-394A-11D3-B153-00C04F79FAA6"
        End If
    End Function

    Private Function GetIeWmp_FileLine() As String
        Dim resultString As New StringBuilder

        If c_VersionNum = 6 Then
            With resultString
                .Append(cr)
                .Append("<PARAM NAME='Filename' VALUE='")
                .Append(MakeFullURL(MediaUrl))
                .Append("'>")
                .Append(cr)
            End With
        Else
            With resultString
                .Append(cr)
                .Append("<PARAM NAME='url' VALUE='")
                .Append(MakeFullURL(MediaUrl))
                .Append("'>")
                .Append(cr)
            End With
        End If

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Version 6 maps the 0..100 volume onto a scale where 0 gives -10000 and other values give
    ''' -1000 plus ten per step: 1 gives -990, 50 gives -500 and 100 gives 0. Other versions get the
    ''' 0..100 value unchanged.
    ''' </summary>
    Private Function GetIeWmp_Volume() As Integer
        Dim returnValue As Integer = Volume

        If c_VersionNum <> 6 Then Return returnValue

        If returnValue = 0 Then Return -10000
        Return -1000 + returnValue * 10
    End Function

    ''' <summary>
    ''' Reduces a path or bare extension to a comma-wrapped token for the extension lists:
    ''' "media/a.wmv" gives ",wmv,", "swf" gives ",swf,", and "" or Nothing gives ",,". Only the
    ''' last period counts, so "a.b.mp3" gives ",mp3,". Letter case is kept as it is.
    ''' </summary>
    Private Function GetLookupExtension(ByVal fileOrExt As String) As String
        Dim resultExt As String = ""
        Dim lastPeriod As Integer

        If fileOrExt <> "" Then
            lastPeriod = fileOrExt.LastIndexOf(".")
            If lastPeriod > -1 Then
                resultExt = fileOrExt.Substring(lastPeriod + 1)
            Else
                resultExt = fileOrExt
            End If
        End If

        Return ("," & resultExt & ",")
    End Function

    ''' <summary>
    ''' Leaves untouched any value containing "http", "file:", "mms:" or "rtsp:" anywhere. Any other
    ''' value loses one leading slash or backslash and has its backslashes turned into slashes, so
    ''' "\clips\a.wmv" becomes "clips/a.wmv". If a colon is still present, as in "C:\a.wmv", the
    ''' text is returned with "invalid" appended; because the colon remains, MakeFullURL later adds
    ''' no page prefix.
    ''' </summary>
    Private Function GetMediaUrl(ByVal inputUrl As String) As String
        Dim intermediaUrl As String
        Dim resultUrl As String

        intermediaUrl = inputUrl

        If intermediaUrl.IndexOf("http") < 0 AndAlso _
            intermediaUrl.IndexOf("file:") < 0 AndAlso _
            intermediaUrl.IndexOf("mms:") < 0 AndAlso _
            intermediaUrl.IndexOf("rtsp:") < 0 Then

            ' Only one leading separator is removed, so "//a.wmv" becomes "/a.wmv".
            If intermediaUrl.StartsWith("\") Or intermediaUrl.StartsWith("/") Then intermediaUrl = intermediaUrl.Remove(0,1)
            If intermediaUrl.IndexOf(":") > -1 Then Return intermediaUrl & "invalid"
            If intermediaUrl.IndexOf("\") > -1 Then intermediaUrl = intermediaUrl.Replace("\", "/")
        End If

        Return intermediaUrl
    End Function

    ''' <summary>
    ''' Returns id and name attributes with a trailing space, or an empty string when ID is empty or
    ''' Nothing, so unnamed controls produce OBJECT tags without an id.
    ''' </summary>
    Private Function GetNameSettings() As String
        Dim resultString As New StringBuilder
        Dim returnValue As String = ""
        Dim idString As String = Me.ID

        If Not idString = "" Then
            With resultString
                .Append("id='")
                .Append(idString)
                .Append("' ")
                .Append("name='")
                .Append(idString)
                .Append("' ")
            End With
            returnValue = resultString.ToString
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Produces one attribute per line in name='value' form, so ("src", "a.swf") becomes
    ''' src='a.swf' after a line break. These attributes build up EMBED tags opened by the WMP,
    ''' Flash or Real part-one builders.
    ''' </summary>
    Private Function GetNSParamString(ByVal paramName As String, ByVal paramValue As String) As String
        Dim resultString As New StringBuilder

        With resultString
            .Append(cr)
            .Append(paramName)
            .Append("='")
            .Append(paramValue)
            .Append("'")
        End With

        Return resultString.ToString
    End Function

    Private Function GetNsWMP_CloseTags() As String
        Dim resultString As New StringBuilder

        With resultString
            .Append(cr)
            .Append("</embed>")
            .Append(cr)
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Writes the attributes shared by every WMP EMBED. Unlike the IE path for version 6, Volume
    ''' goes out on its 0..100 scale, and Name is written even when the ID is empty.
    ''' </summary>
    Private Function GetNsWMP_CommonCode() As String
        Dim resultString As New StringBuilder

        With resultString
            .Append(GetNSParamString("src", MakeFullURL(MediaUrl)))
            .Append(GetNSParamString("Volume", CType(Volume, String)))
            .Append(GetNSParamString("AutoStart", CType(AutoStart, String)))
            .Append(GetNSParamString("Name", Me.ID))

            ' WMP Properties
            .Append(GetNSParamString("AudioStream", "-1"))
            .Append(GetNSParamString("AutoSize", "-1"))
            .Append(GetNSParamString("AnimationAtStart", "-1"))
            .Append(GetNSParamString("AllowScan", "-1"))
            .Append(GetNSParamString("AllowChangeDisplaySize", "-1"))
            .Append(GetNSParamString("AutoRewind", "-1"))
            .Append(GetNSParamString("Balance", "0"))
            .Append(GetNSParamString("BaseURL", ""))
            .Append(GetNSParamString("BufferingTime", "5"))
            .Append(GetNSParamString("CaptioningID", ""))
            .Append(GetNSParamString("ClickToPlay", "-1"))
            .Append(GetNSParamString("CursorType", "0"))
            .Append(GetNSParamString("CurrentMarker", "0"))
            .Append(GetNSParamString("DefaultFrame", ""))
            .Append(GetNSParamString("DisplayMode", "0"))
            .Append(GetNSParamString("DisplaySize", "0"))
            .Append(GetNSParamString("Enabled", "-1"))
            .Append(GetNSParamString("EnablePositionControls", "0"))
            .Append(GetNSParamString("EnableFullScreenControls", "-1"))
            .Append(GetNSParamString("EnableTracker", "-1"))
            .Append(GetNSParamString("InvokeURLs", "-1"))
            .Append(GetNSParamString("Language", "-1"))
            .Append(GetNSParamString("Mute", "0"))
            .Append(GetNSParamString("PreviewMode", "0"))
            .Append(GetNSParamString("SAMILang", ""))
            .Append(GetNSParamString("SAMIStyle", ""))
            .Append(GetNSParamString("SAMIFileName", ""))
            .Append(GetNSParamString("SelectionStart", "-1"))
            .Append(GetNSParamString("SelectionEnd", "-1"))
            .Append(GetNSParamString("SendOpenStateChangeEvents", "-1"))
            .Append(GetNSParamString("SendWarningEvents", "-1"))
            .Append(GetNSParamString("SendErrorEvents", "-1"))
            .Append(GetNSParamString("SendKeyboardEvents", "0"))
            .Append(GetNSParamString("SendMouseClickEvents", "0"))
            .Append(GetNSParamString("SendMouseMoveEvents", "0"))
            .Append(GetNSParamString("SendPlayStateChangeEvents", "-1"))
            .Append(GetNSParamString("ShowCaptioning", "0"))
            .Append(GetNSParamString("ShowAudioControls", "-1"))
            .Append(GetNSParamString("ShowDisplay", "0"))
            .Append(GetNSParamString("ShowGotoBar", "0"))
            .Append(GetNSParamString("ShowPositionControls", "-1"))
            .Append(GetNSParamString("ShowStatusBar", "0"))
            .Append(GetNSParamString("ShowTracker", "-1"))
            .Append(GetNSParamString("TransparentAtStart", "0"))

            .Append(GetNSParamString("VideoBorderWidth", "0"))
            .Append(GetNSParamString("VideoBorderColor", "0"))
            .Append(GetNSParamString("VideoBorder3D", "0"))
            .Append(GetNSParamString("WindowlessVideo", "0"))
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Writes bare width and height attributes from DetermineWidth and DetermineHeight, each
    ''' followed by a line break: with defaults, "width =320" and "height=240".
    ''' </summary>
    Private Function GetNsWMP_dimensions() As String
        Dim resultString As New StringBuilder

        With resultString
            .Append("width =")
            .Append(DetermineWidth())
            .Append(cr)
            .Append("height=")
            .Append(DetermineHeight())
            .Append(cr)
        End With

        Return  resultString.ToString
    End Function

    Private Function GetNsWMP_OpenTags() As String
        Dim resultString As New StringBuilder

        With resultString
            .Append("<Embed type='application/x-mplayer2'")
            .Append(cr)
            .Append("pluginspage = 'http://www.microsoft.com/windows/windowsmedia/download/'")
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Always writes a playcount, 999 when looping and 1 otherwise, whereas the IE path writes
    ''' playcount only when looping.
    ''' </summary>
    Private Function GetNsWmp_SetLoop() As String
        Dim returnValue As String = ""
        Dim resultString As New StringBuilder

        With resultString
            If WillLoop Then
                .Append(GetNSParamString("playcount", "999"))
            Else
                .Append(GetNSParamString("playcount", "1"))
            End If
        End With
        returnValue = resultString.ToString

        Return returnValue
    End Function


    ''' <summary>
    ''' Writes ShowControls as "True" or "False"; unlike the IE path for version 6, visibility is
    ''' not consulted.
    ''' </summary>
    Private Function GetNsWMP_ShowControls() as String
        Dim resultString as new stringBuilder
        dim showControls as Boolean = me.ShowControls

        with resultString
            .Append("ShowControls='")
            .Append(showControls.ToString)
            .Append("'")
            .Append(cr)
        End with

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Dispatches on c_Player to the part builders whose concatenation forms one OBJECT element.
    ''' The parts must stay in order, because only the first opens the tag and only the last closes
    ''' it. An unrecognised c_Player value yields an empty string.
    ''' </summary>
    Private Function GetPlayerCodeIe() As String
        Dim resultString As New StringBuilder
        Dim returnValue As String = ""

        Select Case c_Player
            ' Reached when SetBrowserPlayerVersion saw Automatic; GetAutoPlayer sets a concrete
            ' c_Player before calling back here.
            Case "Automatic"
                returnValue = GetAutoPlayer("ie")
            Case "WMP"
                with resultString
                    .Append(GetWmpText_Ie_Part1)
                    .Append(GetWmpText_Ie_Part2)
                    .Append(GetWmpText_Ie_Part3)
                    .Append(GetWmpText_Ie_Part4)
                    .Append(GetWmpText_Ie_Part5)
                    .Append(GetWmpText_Ie_Part6)
                End with
                returnValue = resultString.ToString
            Case "Real"
                With resultString
                    .Append(GetRealText_Ie_part1())
                    .Append(GetRealText_Ie_part2)
                End With
                returnValue = resultString.ToString
            Case "Flash"
                With resultString
                    .Append(GetFlashText_Ie_Part1())
                    .Append(GetFlashText_Ie_Part2())
                End With
                returnValue = resultString.ToString
            Case "TextOnly"
                returnValue = GetTextOnlyTextIe()
        End Select

        Return returnValue
    End Function

    ''' <summary>
    ''' Wraps the non-ActiveX markup in a div with the same inline position and size as the player,
    ''' closing it after the branch output. Automatic returns GetAutoPlayer's result directly and
    ''' drops this wrapper, because the inner call builds its own.
    ''' </summary>
    Private Function GetPlayerCodeNs() As String
        Dim resultString As New StringBuilder
        Dim returnValue As String = ""
        ' Computed before c_Player is resolved; under Automatic this value is discarded, so the
        ' c_Player-dependent height rule in DetermineHeight takes effect in the inner call.
        Dim positionString As String = GetPositionSettings()

        With resultString
            .Append("<div ")
            .Append(positionString)
            .Append(">")
        End With

            Select Case c_Player
            Case "Automatic"
                Return GetAutoPlayer("Ns")
            Case "WMP"
                with resultString
                    .Append(GetNsWMP_OpenTags)
                    .Append(GetNsWMP_CommonCode)
                    .Append(GetNsWMP_dimensions)
                    .Append(GetNsWMP_ShowControls)
                    .Append(GetNsWmp_SetLoop)
                    .Append(GetNsWMP_CloseTags)
                End with
                returnValue = resultString.ToString
            Case "Real"
                With resultString
                    .Append(GetRealText_Ns_part1)
                    .Append(GetRealText_Ns_part2)
                End With
                returnValue = resultString.ToString
            ' Flash needs only its part one here, because the EMBED it builds is complete.
            Case "Flash"
                With resultString
                    .Append(GetFlashText_Ns_Part1())
                End With
                returnValue = resultString.ToString
            ' Text-only output relies on this wrapper div for position and size; the IE path
            ' builds its own div in GetTextOnlyTextIe instead.
            Case "TextOnly"
                With resultString
                    .Append(GetTextOnlyTextNs)
                End With
                returnValue = resultString.ToString
        End Select

        Return returnValue & "</div>"
    End Function

    ''' <summary>
    ''' Builds the inline style attribute shared by all players. Absolute positioning is added only
    ''' when the control's Style has TOP or LEFT, and width and height always follow in pixels. For
    ''' TOP "10px", LEFT "20px" and default size, it returns style='position: absolute; TOP:10px;
    ''' LEFT:20px; WIDTH:320px; HEIGHT:240px' followed by a space that separates it from the next
    ''' attribute.
    ''' </summary>
    Private Function GetPositionSettings() As String
        Dim resultString As New StringBuilder
        Dim returnValue As String = ""
        Dim leftpos As String = Me.Style("LEFT")
        Dim toppos As String = Me.Style("TOP")
        Dim widthString As String = CType(DetermineWidth, String)
        Dim heightString as String = CType(DetermineHeight, String)

        '  STYLE=""POSITION: absolute; TOP:20px; LEFT:20px; WIDTH:60px; HEIGHT:84px"

        With resultString
            .Append("style='")
            If Not leftpos = "" OrElse Not toppos = "" Then
                .Append("position: absolute; ")
                If Not toppos = "" Then
                    .Append("TOP:")
                    .Append(toppos)
                    .Append("; ")
                End If

                If Not leftpos = "" Then
                    .Append("LEFT:")
                    .Append(leftpos)
                    .Append("; ")
                End If
            End If

            .Append("WIDTH:")
            .Append(widthString)
            .Append("px; ")
            .Append("HEIGHT:")
            .Append(heightString)
            .Append("px")
            .Append("' ")
        End With
        returnValue = resultString.ToString

        Return returnValue
    End Function

    ''' <summary>
    ''' Combines ShowControls with ShowDisplayScreen: controls with the screen give
    ''' "imagewindow,controlpanel", controls alone give "ControlPanel", and no controls give
    ''' "imagewindow" whatever the screen setting is.
    ''' </summary>
    Private Function GetRealControlSetting(ByVal controlSetting As Boolean) As String
        If controlSetting then
            If ShowDisplayScreen Then Return "imagewindow,controlpanel"
            Return "ControlPanel"
        Else
            Return "imagewindow"
        End If
    End Function

    ''' <summary>
    ''' Opens the Real OBJECT with its class id, optional id and name, the position style and a
    ''' codebase; GetRealText_Ie_part2 supplies the PARAM elements and closes the tag.
    ''' </summary>
    Private Function GetRealText_Ie_part1() As String
        Dim resultString As New StringBuilder
        Dim nameSettings As String = GetNameSettings()
        Dim positionSettings As String = GetPositionSettings()

        With resultString
            .Append(cr)
            .Append("<OBJECT ")
            .Append("CLASSID='clsid:CFCDAA03-8BE4-11cf-B84B-0020AFBBCCFA' ")
            .Append(nameSettings)
            .Append(positionSettings)
            .Append(" VIEWASTEXT codebase='http://www.real.com/products/player/index.html'>")
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' CENTER and MAINTAINASPECT are always opposites derived from StretchToFit, so stretching
    ''' gives CENTER False and MAINTAINASPECT True. An assigned BackgroundColor adds its hex value
    ''' without any WMode parameter.
    ''' </summary>
    Private Function GetRealText_Ie_part2() As String
        Dim resultString As New StringBuilder
        Dim controlSetting As String = GetRealControlSetting(ShowControls)

        With resultString
            .Append(GetIEParamString("SRC", MakeFullURL(MediaUrl)))
            .Append(GetIEParamString("AUTOSTART", CType(AutoStart, String)))

            If IsNothing(ViewState("BackgroundColor")) Then
                .Append(GetIEParamString("BACKGROUNDCOLOR", ""))
                .Append(GetIEParamString("WMode", "Transparent"))
            Else
                .Append(GetIEParamString("BACKGROUNDCOLOR", ConvertColorToHex(BackgroundColor)))
            End If
            .Append(GetIEParamString("CENTER", CType(NOT stretchToFit, String)))
            .Append(GetIEParamString("MAINTAINASPECT", CType(StretchToFit, String)))
            .Append(GetIEParamString("Controls", controlSetting))
            .Append(GetIEParamString("Loop", CType(WillLoop, String)))
            .Append(GetIEParamString("AUTOGOTOURL", "False"))
            .Append(GetIEParamString("CONSOLE", "_unique"))
            .Append(GetIEParamString("Imagestatus", "False"))
            .Append(GetIEParamString("SHUFFLE", "False"))
            .Append("</OBJECT>")
        End With
        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Opens a Real EMBED carrying only the style; GetRealText_Ns_part2 appends the attributes and
    ''' the closing bracket, so the two are emitted back to back.
    ''' </summary>
    Private Function GetRealText_Ns_part1() As String
        Dim resultString As New StringBuilder
        Dim positionSettings As String = GetPositionSettings()

        With resultString
            .Append(cr)
            .Append("<EMBED ")
            .Append(positionSettings)
        End With

        Return resultString.ToString
    End Function
    Private Function GetRealText_Ns_part2() As String
        Dim resultString As New StringBuilder
        Dim controlSetting As String = GetRealControlSetting(ShowControls)

        With resultString
            .Append(GetNSParamString("SRC", MakeFullURL(MediaUrl)))
            .Append(GetNSParamString("TYPE", "audio/x-pn-realaudio-plugin"))
            .Append(GetNSParamString("AUTOSTART", CType(AutoStart, String)))
            If IsNothing(ViewState("BackgroundColor")) Then
                .Append(GetNSParamString("BACKGROUNDCOLOR", ""))
                .Append(GetNSParamString("WMode", "Transparent"))
            Else
                .Append(GetNSParamString("BACKGROUNDCOLOR", BackgroundColor.ToString))
            End If
            .Append(GetNSParamString("CENTER", CType(NOT stretchToFit, String)))
            .Append(GetNSParamString("MAINTAINASPECT", CType(StretchToFit, String)))
            .Append(GetNSParamString("Filename", MakeFullURL(MediaUrl)))
            .Append(GetNSParamString("Controls", controlSetting))
            .Append(GetNSParamString("Loop", CType(WillLoop, String)))

            .Append(GetNSParamString("pluginspage", "http://www.real.com/products/player/index.html"))
            .Append(GetNSParamString("AUTOGOTOURL", "False"))
            .Append(GetNSParamString("CONSOLE", "_unique"))
            .Append(GetNSParamString("Imagestatus", "False"))
            .Append(GetNSParamString("SHUFFLE", "False"))
            .Append(">")
        End With

        Return resultString.ToString
    End Function

    Private Function GetTextOnlyTextIe() As String
        Dim tempText As String = DisplayText
        Dim positionSettings As String = GetPositionSettings()
        Dim closeTag As String = "</div>"
        Dim openTag As String = "<div " & positionSettings & ">"

        ' Text mode encodes HTML and turns each CRLF pair into <br>. For example, "a<b", CRLF, "c"
        ' becomes "a&lt;b<br>c". A lone LF is left as is. HTML mode writes DisplayText unchanged.
        If DisplayTextMode = DisplayTextModeEnum.Text Then
            tempText = HttpUtility.HtmlEncode(tempText)
            tempText = tempText.Replace(cr, webCr)
        End If

        Return openTag & tempText & closeTag
    End Function

    ''' <summary>
    ''' Encodes the same way as GetTextOnlyTextIe but adds no div of its own, since GetPlayerCodeNs
    ''' already wraps the output.
    ''' </summary>
    Private Function GetTextOnlyTextNs() As String
        Dim resultString As String = DisplayText

        If DisplayTextMode = DisplayTextModeEnum.Text Then
            resultString = HttpUtility.HtmlEncode(resultString)
            resultString = resultString.replace(cr, webCr)
        End If

        Return resultString
    End Function

    ''' <summary>
    ''' Opens the WMP OBJECT. Version 6 adds codebase and type attributes, while other versions end
    ''' the tag right after VIEWASTEXT. Parts 2 through 5 only add PARAM elements, and Part 6 closes
    ''' the OBJECT.
    ''' </summary>
    Private Function GetWmpText_Ie_Part1() As String
        Dim resultString As New StringBuilder
        Dim classidLine As String = GetIeWmp_ClassID()
        Dim nameSettings As String = GetNameSettings()
        Dim positionSettings As String = GetPositionSettings()

        With resultString
            .Append(cr)
            .Append("<OBJECT ")
            .Append(nameSettings)
            .Append(positionSettings)
            .Append("classid = ")
            .Append(classidLine)
            If c_VersionNum = 6 Then
                .Append(" VIEWASTEXT codebase='http://activex.microsoft.com/activex/controls/mplayer/en/nsmp2inf.cab#version=6,0,0,0' Loading Microsoft Windows Media Player components...' type='application/x-oleobject'>")
            Else
                .Append(" VIEWASTEXT>")
            End If
            .Append(GetDemoText)
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Version 7 names the media parameter "url"; every other version uses "Filename".
    ''' </summary>
    Private Function GetWmpText_Ie_Part2() As String
        Dim filenameLine As String
        filenameLine = "Filename"
        If c_VersionNum = 7 Then filenameLine = "url"
        Return GetIEParamString(filenameLine, MakeFullURL(MediaUrl))
    End Function
    ''' <summary>
    ''' Volume passes through GetIeWmp_Volume, so version 6 receives the rescaled value. An unset
    ''' BackgroundColor adds a transparent WMode, while an assigned one adds only the hex
    ''' DisplayBackColor.
    ''' </summary>
    Private Function GetWmpText_Ie_Part3() As String
        Dim resultString As New StringBuilder
        Dim volumeSetting As Integer = GetIeWmp_Volume()

        With resultString
            .Append(GetIEParamString("AutoStart", CType(AutoStart, String)))
            .Append(GetIEParamString("AnimationAtStart", CType(HasLogo, String)))

            If IsNothing(ViewState("BackgroundColor")) Then
                .Append(GetIEParamString("DisplayBackColor", ""))
                .Append(GetIEParamString("WMode", "Transparent"))
            Else
                .Append(GetIEParamString("DisplayBackColor", ConvertColorToHex(BackgroundColor)))
            End If
            .Append(GetIEParamString("EnableContextMenu", CType(HasMenu, String)))
            .Append(GetIEParamString("Name", Me.ID))
            .Append(GetIEParamString("Volume", CType(volumeSetting, String)))
            .Append(GetIEParamString("StretchToFit", CType(StretchToFit, String)))
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Version 7 sets uiMode to "full" or "none" straight from ShowControls. Other versions use
    ''' showControls from DetermineShowControls, which is False when the control is invisible.
    ''' </summary>
    Private Function GetWmpText_Ie_Part4() As String
        Dim resultString As New StringBuilder
        Dim returnValue As String = CType(DetermineShowControls(showControls), String)
        Dim controlSetting As String

        If c_VersionNum = 7 Then
            If ShowControls Then
                controlSetting = "full"
            Else
                controlSetting = "none"
            End If
            Return GetIEParamString("uiMode", controlSetting)
        Else
            Return GetIEParamString("showControls", returnValue)
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string when not looping, so no playcount parameter appears in the OBJECT.
    ''' </summary>
    Private Function GetWmpText_Ie_Part5() As String
        
        dim returnValue as string = ""
        
        If WillLoop Then returnValue = GetIEParamString("playcount", "999")

        return returnValue
    End Function

    ''' <summary>
    ''' Writes the fixed WMP parameters and then closes the OBJECT opened in Part 1, so it must be
    ''' the last part appended.
    ''' </summary>
    Private Function GetWmpText_Ie_Part6() As String
        Dim resultString As New StringBuilder

        With resultString
            ' WMP Properties
            .Append(GetIEParamString("AudioStream", "-1"))
            .Append(GetIEParamString("AutoSize", "-1"))
            .Append(GetIEParamString("AllowScan", "-1"))
            .Append(GetIEParamString("AllowChangeDisplaySize", "-1"))
            .Append(GetIEParamString("AutoRewind", "-1"))
            .Append(GetIEParamString("Balance", "0"))
            .Append(GetIEParamString("BaseURL", ""))
            .Append(GetIEParamString("BufferingTime", "5"))
            .Append(GetIEParamString("CaptioningID", ""))
            .Append(GetIEParamString("ClickToPlay", "-1"))
            .Append(GetIEParamString("CursorType", "0"))
            .Append(GetIEParamString("CurrentMarker", "0"))
            .Append(GetIEParamString("DefaultFrame", ""))
            .Append(GetIEParamString("DisplayMode", "0"))
            .Append(GetIEParamString("DisplaySize", "0"))
            .Append(GetIEParamString("Enabled", "-1"))
            .Append(GetIEParamString("EnablePositionControls", "0"))
            .Append(GetIEParamString("EnableFullScreenControls", "-1"))
            .Append(GetIEParamString("EnableTracker", "-1"))
            .Append(GetIEParamString("InvokeURLs", "-1"))
            .Append(GetIEParamString("Language", "-1"))
            .Append(GetIEParamString("Mute", "0"))
            .Append(GetIEParamString("PreviewMode", "0"))
            .Append(GetIEParamString("SAMILang", ""))
            .Append(GetIEParamString("SAMIStyle", ""))
            .Append(GetIEParamString("SAMIFileName", ""))
            .Append(GetIEParamString("SelectionStart", "-1"))
            .Append(GetIEParamString("SelectionEnd", "-1"))
            .Append(GetIEParamString("SendOpenStateChangeEvents", "-1"))
            .Append(GetIEParamString("SendWarningEvents", "-1"))
            .Append(GetIEParamString("SendErrorEvents", "-1"))
            .Append(GetIEParamString("SendKeyboardEvents", "0"))
            .Append(GetIEParamString("SendMouseClickEvents", "0"))
            .Append(GetIEParamString("SendMouseMoveEvents", "0"))
            .Append(GetIEParamString("SendPlayStateChangeEvents", "-1"))
            .Append(GetIEParamString("ShowCaptioning", "0"))
            .Append(GetIEParamString("ShowAudioControls", "-1"))
            .Append(GetIEParamString("ShowDisplay", "0"))
            .Append(GetIEParamString("ShowGotoBar", "0"))
            .Append(GetIEParamString("ShowPositionControls", "-1"))
            .Append(GetIEParamString("ShowStatusBar", "0"))
            .Append(GetIEParamString("ShowTracker", "-1"))
            .Append(GetIEParamString("TransparentAtStart", "0"))
            .Append(GetIEParamString("VideoBorderWidth", "0"))
            .Append(GetIEParamString("VideoBorderColor", "0"))
            .Append(GetIEParamString("VideoBorder3D", "0"))
            .Append(GetIEParamString("WindowlessVideo", "0"))
            .Append("</OBJECT>")
            .Append(cr)
        End With

        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Treats a value without a colon as relative to the current page's folder. The request URL,
    ''' cut after its last slash, is put in front, so "clips/a.wmv" on a page at .../app/page.aspx
    ''' becomes .../app/clips/a.wmv. Anything containing a colon, including scheme URLs and values
    ''' GetMediaUrl marked "invalid", is returned unchanged. It reads Page.Request, so it works only
    ''' during a request.
    ''' </summary>
    Private Function MakeFullURL(ByVal urlVar As String) As String
        Dim filePath As String = Page.Request.Path
        Dim returnValue As String
        Dim hostinfo As String

        returnValue = urlVar

        ' IndexOf returns -1 when the colon is absent, so this test selects the relative case.
        If urlVar.IndexOf(":") <= - 1 Then
            hostinfo = RemoveFileFromURL(Page.Request.Url.GetLeftPart(UriPartial.Path))
            ' Only the page-folder prefix is attribute-encoded; the stored relative part is
            ' appended as it is.
            returnValue = HttpUtility.HtmlAttributeEncode(hostinfo) & returnValue
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Keeps everything up to and including the last slash; with no slash, LastIndexOf gives -1 and
    ''' the result is an empty string.
    ''' </summary>
    Private Function RemoveFileFromURL(ByVal urlVar As String) As String
        Return urlVar.Substring(0, urlVar.LastIndexOf("/") + 1)
    End Function

    ''' <summary>
    ''' Resolves player and browser before building any markup, because every builder reads c_Player
    ''' and c_VersionNum and the branch choice reads c_BrowserIsIe; the finished string is written
    ''' in a single call.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim resultString As String
        SetBrowserPlayerVersion()

        If c_BrowserIsIE Then
            resultString = GetPlayerCodeIe()
        Else
            resultString = GetPlayerCodeNs()
        End If

        writer.Write(resultString)
    End Sub

    ''' <summary>
    ''' Maps PlayerType onto c_Player and c_VersionNum. Automatic and TextOnly get version 1 and
    ''' Real gets 6, and none of the builders on those paths branches on that number. It reads
    ''' Page.Request.Browser, so it needs a live request.
    ''' </summary>
    Friend Sub SetBrowserPlayerVersion()
        Select Case PlayerType
            Case TypeOfPlayer.Automatic
                c_Player = "Automatic"
                c_VersionNum = 1
            Case TypeOfPlayer.Windows_Media_Player_6
                c_Player = "WMP"
                c_VersionNum = 6
            Case TypeOfPlayer.Windows_Media_Player_7or9
                c_Player = "WMP"
                c_VersionNum = 7
            Case TypeOfPlayer.Flash_Player_5
                c_Player = "Flash"
                c_VersionNum = 5
            Case TypeOfPlayer.Flash_Player_6_mx
                c_Player = "Flash"
                c_VersionNum = 6
            Case TypeOfPlayer.Flash_Player_Newer
                c_Player = "Flash"
                c_VersionNum = 7
            Case TypeOfPlayer.Real_Player_G2_or_Newer
                c_Player = "Real"
                c_VersionNum = 6
            Case TypeOfPlayer.TextOnly
                c_Player = "TextOnly"
                c_VersionNum = 1

        End Select

        ' Takes ActiveX support from the request's browser capabilities; any browser that does not
        ' report it receives the EMBED markup.
        If Page.Request.Browser.ActiveXControls Then
            c_BrowserIsIe = True
        Else
            c_BrowserIsIe = False
        End If
    End Sub

End Class
End Namespace
