' Exposes a lazily created ResourceManager that reads the named resource set from the assembly
' containing this class, plus a settable culture for lookups.
Imports MimeVex
Namespace Global.EvdaLor.Web.UI.Controls.Properties
   <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
   System.Diagnostics.DebuggerNonUserCodeAttribute()> _
   Friend Class Resources

      ''' <summary>
      ''' Nothing until the ResourceManager property is first read, then holds the manager for all
      ''' later reads.
      ''' </summary>
      Private Shared resourceMan As Global.System.Resources.ResourceManager

      ''' <summary>
      ''' Stays Nothing until Culture is assigned; only the Culture property reads or writes it
      ''' here.
      ''' </summary>
      Private Shared resourceCulture As Global.System.Globalization.CultureInfo

      Friend Sub New()
      End Sub

      '<summary>
      '  Returns the cached ResourceManager instance used by this class.
      '</summary>
      <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
      Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
         Get
            ' The first read builds the manager against this class's assembly, and every later
            ' read returns the stored instance.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
               Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MimeVex.Web.UI.ManageImage.Properties.Resources", GetType(Resources).Assembly)
               resourceMan = temp
            End If
            Return resourceMan
         End Get
      End Property

      '<summary>
      '  Overrides the current thread's CurrentUICulture property for all
      '  resource lookups using this strongly typed resource class.
      '</summary>
      <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
      Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
         Get
            Return resourceCulture
         End Get
         Set(ByVal value As Global.System.Globalization.CultureInfo)
            ' Any value, including Nothing, is stored as given.
            resourceCulture = value
         End Set
      End Property
   End Class
End Namespace
