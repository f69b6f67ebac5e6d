Partial Class formMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdClose As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdReset As Janus.Windows.EditControls.UIButton
    Friend WithEvents Grid As Janus.Windows.GridEX.GridEX
    Friend WithEvents cmdDelete As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdUp As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdDown As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdOK As Janus.Windows.EditControls.UIButton
    Friend WithEvents comboLines As Janus.Windows.EditControls.UIComboBox

    'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ' Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    ' Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    ' Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(formMain))
        Me.Grid = New Janus.Windows.GridEX.GridEX()
        Me.cmdUp = New Janus.Windows.EditControls.UIButton()
        Me.cmdDown = New Janus.Windows.EditControls.UIButton()
        Me.cmdOK = New Janus.Windows.EditControls.UIButton()
        Me.cmdClose = New Janus.Windows.EditControls.UIButton()
        Me.cmdReset = New Janus.Windows.EditControls.UIButton()
        Me.cmdDelete = New Janus.Windows.EditControls.UIButton()
        Me.comboLines = New Janus.Windows.EditControls.UIComboBox()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.AllowCardSizing = False
        Me.Grid.AllowColumnDrag = False
        Me.Grid.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grid.GroupByBoxVisible = False
        Me.Grid.Location = New System.Drawing.Point(8, 8)
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(632, 264)
        Me.Grid.TabIndex = 0
        '
        'cmdUp
        '
        Me.cmdUp.Image = CType(resources.GetObject("cmdUp.Image"), System.Drawing.Image)
        Me.cmdUp.ImageSize = New System.Drawing.Size(24, 24)
        Me.cmdUp.Location = New System.Drawing.Point(8, 280)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.Size = New System.Drawing.Size(40, 32)
        Me.cmdUp.TabIndex = 1
        '
        'cmdDown
        '
        Me.cmdDown.Image = CType(resources.GetObject("cmdDown.Image"), System.Drawing.Image)
        Me.cmdDown.ImageSize = New System.Drawing.Size(24, 24)
        Me.cmdDown.Location = New System.Drawing.Point(56, 280)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.Size = New System.Drawing.Size(40, 32)
        Me.cmdDown.TabIndex = 2
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageSize = New System.Drawing.Size(24, 24)
        Me.cmdOK.Location = New System.Drawing.Point(600, 280)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(40, 32)
        Me.cmdOK.TabIndex = 3
        '
        'cmdClose
        '
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageSize = New System.Drawing.Size(24, 24)
        Me.cmdClose.Location = New System.Drawing.Point(552, 280)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(40, 32)
        Me.cmdClose.TabIndex = 4
        '
        'cmdReset
        '
        Me.cmdReset.Image = CType(resources.GetObject("cmdReset.Image"), System.Drawing.Image)
        Me.cmdReset.ImageSize = New System.Drawing.Size(24, 24)
        Me.cmdReset.Location = New System.Drawing.Point(152, 280)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(40, 32)
        Me.cmdReset.TabIndex = 8
        '
        'cmdDelete
        '
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageSize = New System.Drawing.Size(24, 24)
        Me.cmdDelete.Location = New System.Drawing.Point(104, 280)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(40, 32)
        Me.cmdDelete.TabIndex = 7
        '
        'comboLines
        '
        Me.comboLines.ComboStyle = Janus.Windows.EditControls.ComboStyle.DropDownList
        Me.comboLines.Location = New System.Drawing.Point(208, 288)
        Me.comboLines.Name = "comboLines"
        Me.comboLines.Size = New System.Drawing.Size(328, 20)
        Me.comboLines.TabIndex = 9
        '
        'formMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(650, 320)
        Me.Controls.Add(Me.comboLines)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdDown)
        Me.Controls.Add(Me.cmdUp)
        Me.Controls.Add(Me.Grid)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "formMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Act-Phone-Edit-Plus"
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
