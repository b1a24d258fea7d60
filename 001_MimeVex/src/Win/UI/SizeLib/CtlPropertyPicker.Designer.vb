Namespace Win.UI.SizeLib
Partial Class CtlPropertyPicker
    Inherits System.Windows.Forms.UserControl

    'CtlPropertyPicker overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private TrvProperties As System.Windows.Forms.TreeView
    Private PnlBottom As System.Windows.Forms.Panel
    Private BtnCancel As System.Windows.Forms.Button
    Private BtnOk As System.Windows.Forms.Button
    Private ImgLst As System.Windows.Forms.ImageList
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CtlPropertyPicker))
        Me.TrvProperties = New System.Windows.Forms.TreeView
        Me.ImgLst = New System.Windows.Forms.ImageList(components)
        Me.PnlBottom = New System.Windows.Forms.Panel
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOk = New System.Windows.Forms.Button
        Me.PnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'TrvProperties
        '
        Me.TrvProperties.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TrvProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrvProperties.ImageList = Me.ImgLst
        Me.TrvProperties.Location = New System.Drawing.Point(0, 0)
        Me.TrvProperties.Name = "TrvProperties"
        Me.TrvProperties.PathSeparator = "."
        Me.TrvProperties.Size = New System.Drawing.Size(168, 152)
        Me.TrvProperties.Sorted = True
        Me.TrvProperties.TabIndex = 0
        AddHandler Me.TrvProperties.DoubleClick, AddressOf Me.TrvProperties_DoubleClick
        AddHandler Me.TrvProperties.AfterSelect, AddressOf Me.TrvProperties_AfterSelect
        '
        'ImgLst
        '
        Me.ImgLst.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgLst.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgLst.ImageStream = CType(resources.GetObject("ImgLst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLst.TransparentColor = System.Drawing.Color.Transparent
        '
        'PnlBottom
        '
        Me.PnlBottom.Controls.Add(Me.BtnCancel)
        Me.PnlBottom.Controls.Add(Me.BtnOk)
        Me.PnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlBottom.Location = New System.Drawing.Point(0, 152)
        Me.PnlBottom.Name = "PnlBottom"
        Me.PnlBottom.Size = New System.Drawing.Size(168, 32)
        Me.PnlBottom.TabIndex = 1
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnCancel.Location = New System.Drawing.Point(88, 5)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "Cancel"
        AddHandler Me.BtnCancel.Click, AddressOf Me.BtnCancel_Click
        '
        'BtnOk
        '
        Me.BtnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOk.Enabled = False
        Me.BtnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnOk.Location = New System.Drawing.Point(5, 5)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.TabIndex = 0
        Me.BtnOk.Text = "Ok"
        AddHandler Me.BtnOk.Click, AddressOf Me.BtnOk_Click
        '
        'CtlPropertyPicker
        '
        Me.Controls.Add(Me.TrvProperties)
        Me.Controls.Add(Me.PnlBottom)
        Me.Name = "CtlPropertyPicker"
        Me.Size = New System.Drawing.Size(168, 184)
        Me.PnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
