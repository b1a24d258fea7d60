Imports MimeVex.Mail.Common.Collection
Imports MimeVex.Mail.Message.Build

Namespace Mail.Message.Build
''' <summary>
''' Represents a collection of Body Parts
''' </summary>
''' <remarks></remarks>
Public Class BodyPartCollection
    Inherits MimeVex.Mail.Common.Collection

    ''' <summary>
    ''' Adds a new Text BodyPart to the collection
    ''' </summary>
    ''' <param name="BodyPartObj">BodyPart object to add</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal BodyPartObj As BodyPart)
        ' The object is stored as given, so later changes to it show up in the collection.
        pArray.Add(BodyPartObj)
    End Sub

    ''' <summary>
    ''' Add a new quoted-printable encoded Plain Text BodyPart to the collection
    ''' </summary>
    ''' <param name="Body">Body of the BodyPart</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal Body As String)
        ' A single string becomes a Plain part with quoted-printable encoding.
        Add(Body, BodyPartFormat.Plain, BodyPartEncoding.QuotedPrintable)
    End Sub

    ''' <summary>
    ''' Adds a new text BodyPart to the collection
    ''' </summary>
    ''' <param name="Body">Body of the BodyPart</param>
    ''' <param name="Format">Format of the BodyPart</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal Body As String, ByVal Format As BodyPartFormat)
        ' Encoding defaults to QuotedPrintable.
        Add(Body, Format, BodyPartEncoding.QuotedPrintable)
    End Sub

    ''' <summary>
    ''' Adds a new text BodyPart to the collection
    ''' </summary>
    ''' <param name="Body">Body of the BodyPart</param>
    ''' <param name="Format">Format of the BodyPart</param>
    ''' <param name="Encoding">Encoding of the body of the BodyPart</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal Body As String, ByVal Format As BodyPartFormat, ByVal Encoding As BodyPartEncoding)
        pArray.Add(New BodyPart(Body, Format, Encoding))
    End Sub

    ''' <summary>
    ''' The Add overloads store only BodyPart objects, so the DirectCast holds for items added
    ''' through them.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As BodyPart
        Get
            Return DirectCast(pArray.Item(index), BodyPart)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class
End Namespace
