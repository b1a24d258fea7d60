Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace Web.UI.MediaObjects
''' -----------------------------------------------------------------------------
''' Class	 : MediaObjects.VBTrainFileReferenceEditor
''' 
''' 	Default FilterList decorated with filters
''' -----------------------------------------------------------------------------
Public Class VBTrainFileReferenceEditor
	Inherits System.Drawing.Design.UITypeEditor

	' The host will call this method to edit our object.
	' The "context" gives us some useful services.
	' Note that in some scenarios (eg custom form that calls PropertyGrid.SelectedObject),
	' the context may give us a null instance and null PropertyDescriptor as there are
	' no components/properties, so there is no other context.
	Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
		' The dialog is titled with the name of the property being edited.
		Dim myEditor As New FileReferenceEditor(If(context IsNot Nothing AndAlso context.PropertyDescriptor IsNot Nothing, context.PropertyDescriptor.Name, String.Empty), "the application")
		Dim svc As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
		' The edited value is treated as a String file reference.
		myEditor.FileReference = CType(value, String)

		Dim allFiles As String = "All files (*.*)|*.*"

		Dim flas As String = "Flash files (*.swf)|*.swf"
		Dim audios As String = "WMP Audio (*.aif;*.aifc;*.aiff;*.asf;*.asx;*.au;*.cda;*.m3u;*.mid;*.midi;*.mp2;*.mp3;*.mpa;*.mpe;*.rmi;*.snd;*.wav;*.wax;*.wma;*.wmp;*.wmx)|*.aif;*.aifc;*.aiff;*.asf;*.asx;*.au;*.cda;*.m3u;*.mid;*.midi;*.mp2;*.mp3;*.mpa;*.mpe;*.rmi;*.snd;*.wav;*.wax;*.wma;*.wmp;*.wmx" & "|" & "WMP Video (*.asf;*.asx;*.avi;*.m1v;*.mpeg;*.mpg;*.mpv2;*.wmp;*.wmv;*.wmx;*.wvx)|*.asf;*.asx;*.avi;*.m1v;*.mpeg;*.mpg;*.mpv2;*.wmp;*.wmv;*.wmx;*.wvx"

		Dim reala As String = "Real Audio, (*.aa;*.aif;*.aiff;*.au;*.cda;*.lar;*.lavs;*.lks;*.lqt;*.m3u;*.mid;*.midi;*.mp1;*.mp2;*.mp3;*.mpa;*.mpe;*.mpga;*.pls;*.ra;*.ram;*.rm;*.rmx;*.rnx;*.rpm;*.smi;*.smil;*.ssm;*.wav)|*.aa;*.aif;*.aiff;*.au;*.cda;*.lar;*.lavs;*.lks;*.lqt;*.m3u;*.mid;*.midi;*.mp1;*.mp2;*.mp3;*.mpa;*.mpe;*.mpga;*.pls;*.ra;*.ram;*.rm;*.rmx;*.rnx;*.rpm;*.smi;*.smil;*.ssm;*.wav"
		Dim realv As String = "Real Video (*.avi;*.m1v;*.m2v;*.mpeg;*.mpg;*.mps;*.mpv;*.rm;*.rp;*.rv;*.sdp;*.smi;*.smil;*.ssm;*.vcd;*.Video;*.vob)|*.avi;*.m1v;*.m2v;*.mpeg;*.mpg;*.mps;*.mpv;*.rm;*.rp;*.rv;*.sdp;*.smi;*.smil;*.ssm;*.vcd;*.Video;*.vob"
		Dim realO As String = "Real Other (*.mnd;*.mns;*.rf;*.rt;*.vpg;*.vpg)|*.mnd;*.mns;*.rf;*.rt;*.vpg;*.vpg"

		' Each entry is a "description|patterns" pair, and pairs are joined with "|". audios
		' already holds two pairs (audio and video), so the dialog lists six types.
		Dim strReal As String = reala & "|" & realv & "|" & realO

		' The order of the pairs is the order of the type list in the dialog, with All files
		' first.
		myEditor.FilterList = allFiles & "|" & audios & "|" & flas & "|" & strReal

		' Only OK replaces the value. Cancelling returns the value that was passed in.
		If svc.ShowDialog(myEditor) = DialogResult.OK Then
			value = myEditor.FileReference
		End If
		myEditor.Dispose()
		Return value
	End Function

	' Indicate we want to use the modal dialog form style
	' Alternative is to paint directly on the Properties window, see UITypeEditor docs.
	Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
		' Modal makes the property grid show an ellipsis button that calls EditValue.
		Return System.Drawing.Design.UITypeEditorEditStyle.Modal
	End Function

End Class
End Namespace
