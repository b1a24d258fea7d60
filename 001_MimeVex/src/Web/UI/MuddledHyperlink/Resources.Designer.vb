Namespace Web.UI.MuddledHyperlink
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
	 System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
	Friend Class Resources
		
		Private Shared resourceMan As Global.System.Resources.ResourceManager
		
		Private Shared resourceCulture As Global.System.Globalization.CultureInfo
		
		<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
		Friend Sub New()
			MyBase.New
		End Sub
		
		'<summary>
		'  Returns the cached ResourceManager instance used by this class.
		'</summary>
		<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
		Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
			Get
				If Object.ReferenceEquals(resourceMan, Nothing) Then
					Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MimeVex.Web.UI.MuddledHyperlink", GetType(Resources).Assembly)
					resourceMan = temp
				End If
				Return resourceMan
			End Get
		End Property
		
		'<summary>
		'  Overrides the current thread's CurrentUICulture property for all
		'  resource lookups using this strongly typed resource class.
		'</summary>
		<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
		Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
			Get
				Return resourceCulture
			End Get
			Set
				resourceCulture = value
			End Set
		End Property
		
		Friend Shared ReadOnly Property obnavto0() As String
			Get
				Return ResourceManager.GetString("obnavto0", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto1() As String
			Get
				Return ResourceManager.GetString("obnavto1", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto2() As String
			Get
				Return ResourceManager.GetString("obnavto2", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto3() As String
			Get
				Return ResourceManager.GetString("obnavto3", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto4() As String
			Get
				Return ResourceManager.GetString("obnavto4", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto5() As String
			Get
				Return ResourceManager.GetString("obnavto5", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto6() As String
			Get
				Return ResourceManager.GetString("obnavto6", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto7() As String
			Get
				Return ResourceManager.GetString("obnavto7", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto8() As String
			Get
				Return ResourceManager.GetString("obnavto8", resourceCulture)
			End Get
		End Property
		
		Friend Shared ReadOnly Property obnavto9() As String
			Get
				Return ResourceManager.GetString("obnavto9", resourceCulture)
			End Get
		End Property
	End Class
End Namespace
