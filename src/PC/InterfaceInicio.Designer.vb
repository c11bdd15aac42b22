Namespace PC
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InterfaceInicio
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents BotonImportDXF As System.Windows.Forms.Button
    Friend WithEvents BotonImportMDT As System.Windows.Forms.Button
    Friend WithEvents PanelImporar As System.Windows.Forms.GroupBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BotonImportPuntos As System.Windows.Forms.Button
    Friend WithEvents PanelConversion As System.Windows.Forms.GroupBox
    Friend WithEvents BotonConvertir As System.Windows.Forms.Button
    Friend WithEvents ListBoxFormatos As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents OpcionSeparadoComas As System.Windows.Forms.RadioButton
    Friend WithEvents OpcionSeparadoEspacios As System.Windows.Forms.RadioButton

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BotonImportDXF = New System.Windows.Forms.Button
        Me.PanelImporar = New System.Windows.Forms.GroupBox
        Me.BotonImportPuntos = New System.Windows.Forms.Button
        Me.BotonImportMDT = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.PanelConversion = New System.Windows.Forms.GroupBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.BotonConvertir = New System.Windows.Forms.Button
        Me.ListBoxFormatos = New System.Windows.Forms.ComboBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.OpcionSeparadoComas = New System.Windows.Forms.RadioButton
        Me.OpcionSeparadoEspacios = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.PanelImporar.SuspendLayout()
        Me.PanelConversion.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'BotonImportDXF
        '
        Me.BotonImportDXF.Location = New System.Drawing.Point(16, 24)
        Me.BotonImportDXF.Name = "BotonImportDXF"
        Me.BotonImportDXF.Size = New System.Drawing.Size(56, 40)
        Me.BotonImportDXF.TabIndex = 0
        Me.BotonImportDXF.Text = "DXF"
        '
        'PanelImporar
        '
        Me.PanelImporar.Controls.Add(Me.BotonImportPuntos)
        Me.PanelImporar.Controls.Add(Me.BotonImportMDT)
        Me.PanelImporar.Controls.Add(Me.BotonImportDXF)
        Me.PanelImporar.Location = New System.Drawing.Point(8, 8)
        Me.PanelImporar.Name = "PanelImporar"
        Me.PanelImporar.Size = New System.Drawing.Size(216, 80)
        Me.PanelImporar.TabIndex = 1
        Me.PanelImporar.TabStop = False
        Me.PanelImporar.Text = "IMPORTAR a POCKET DATA"
        '
        'BotonImportPuntos
        '
        Me.BotonImportPuntos.Location = New System.Drawing.Point(144, 24)
        Me.BotonImportPuntos.Name = "BotonImportPuntos"
        Me.BotonImportPuntos.Size = New System.Drawing.Size(64, 40)
        Me.BotonImportPuntos.TabIndex = 3
        Me.BotonImportPuntos.Text = "PUNTOS"
        '
        'BotonImportMDT
        '
        Me.BotonImportMDT.Location = New System.Drawing.Point(80, 24)
        Me.BotonImportMDT.Name = "BotonImportMDT"
        Me.BotonImportMDT.Size = New System.Drawing.Size(56, 40)
        Me.BotonImportMDT.TabIndex = 1
        Me.BotonImportMDT.Text = "MDT"
        '
        'PanelConversion
        '
        Me.PanelConversion.Controls.Add(Me.TabControl1)
        Me.PanelConversion.Location = New System.Drawing.Point(8, 96)
        Me.PanelConversion.Name = "PanelConversion"
        Me.PanelConversion.Size = New System.Drawing.Size(252, 160)
        Me.PanelConversion.TabIndex = 4
        Me.PanelConversion.TabStop = False
        Me.PanelConversion.Text = "CONVERSION DE FORMATOS"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(8, 24)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(232, 124)
        Me.TabControl1.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.BotonConvertir)
        Me.TabPage1.Controls.Add(Me.ListBoxFormatos)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(224, 98)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Formato"
        '
        'BotonConvertir
        '
        Me.BotonConvertir.Location = New System.Drawing.Point(132, 12)
        Me.BotonConvertir.Name = "BotonConvertir"
        Me.BotonConvertir.Size = New System.Drawing.Size(64, 24)
        Me.BotonConvertir.TabIndex = 1
        Me.BotonConvertir.Text = "Convertir"
        '
        'ListBoxFormatos
        '
        Me.ListBoxFormatos.Location = New System.Drawing.Point(4, 12)
        Me.ListBoxFormatos.Name = "ListBoxFormatos"
        Me.ListBoxFormatos.Size = New System.Drawing.Size(120, 21)
        Me.ListBoxFormatos.TabIndex = 5
        Me.ListBoxFormatos.Text = "ComboBox1"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.OpcionSeparadoComas)
        Me.TabPage2.Controls.Add(Me.OpcionSeparadoEspacios)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(224, 98)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Separador datos"
        '
        'OpcionSeparadoComas
        '
        Me.OpcionSeparadoComas.Checked = True
        Me.OpcionSeparadoComas.Location = New System.Drawing.Point(8, 16)
        Me.OpcionSeparadoComas.Name = "OpcionSeparadoComas"
        Me.OpcionSeparadoComas.Size = New System.Drawing.Size(196, 16)
        Me.OpcionSeparadoComas.TabIndex = 6
        Me.OpcionSeparadoComas.TabStop = True
        Me.OpcionSeparadoComas.Text = "Separado por comas"
        '
        'OpcionSeparadoEspacios
        '
        Me.OpcionSeparadoEspacios.Location = New System.Drawing.Point(8, 44)
        Me.OpcionSeparadoEspacios.Name = "OpcionSeparadoEspacios"
        Me.OpcionSeparadoEspacios.Size = New System.Drawing.Size(192, 16)
        Me.OpcionSeparadoEspacios.TabIndex = 7
        Me.OpcionSeparadoEspacios.Text = "Separado por espacios"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 268)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(244, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Versión : febrero 2010"
        '
        'InterfaceInicio
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(270, 292)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PanelConversion)
        Me.Controls.Add(Me.PanelImporar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InterfaceInicio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pocket Data para PC v 1.0"
        Me.PanelImporar.ResumeLayout(False)
        Me.PanelConversion.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
