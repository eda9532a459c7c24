<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSelectRange
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RangeGroup = New System.Windows.Forms.GroupBox()
        Me.SecondColumnLabel = New System.Windows.Forms.Label()
        Me.FirstColumnLabel = New System.Windows.Forms.Label()
        Me.SecondRowLabel = New System.Windows.Forms.Label()
        Me.FirstRowLabel = New System.Windows.Forms.Label()
        Me.SecondColumnBox = New System.Windows.Forms.ComboBox()
        Me.FirstColumnBox = New System.Windows.Forms.ComboBox()
        Me.SecondRowBox = New System.Windows.Forms.ComboBox()
        Me.FirstRowBox = New System.Windows.Forms.ComboBox()
        Me.RangeGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'RangeGroup
        '
        Me.RangeGroup.Controls.Add(Me.SecondColumnLabel)
        Me.RangeGroup.Controls.Add(Me.FirstColumnLabel)
        Me.RangeGroup.Controls.Add(Me.SecondRowLabel)
        Me.RangeGroup.Controls.Add(Me.FirstRowLabel)
        Me.RangeGroup.Controls.Add(Me.SecondColumnBox)
        Me.RangeGroup.Controls.Add(Me.FirstColumnBox)
        Me.RangeGroup.Controls.Add(Me.SecondRowBox)
        Me.RangeGroup.Controls.Add(Me.FirstRowBox)
        Me.RangeGroup.Location = New System.Drawing.Point(3, 3)
        Me.RangeGroup.Name = "grSelectRange"
        Me.RangeGroup.Size = New System.Drawing.Size(323, 91)
        Me.RangeGroup.TabIndex = 11
        Me.RangeGroup.TabStop = False
        Me.RangeGroup.Text = "Select Range Of Data"
        '
        'SecondColumnLabel
        '
        Me.SecondColumnLabel.AutoSize = True
        Me.SecondColumnLabel.Location = New System.Drawing.Point(239, 23)
        Me.SecondColumnLabel.Name = "Label4"
        Me.SecondColumnLabel.Size = New System.Drawing.Size(65, 13)
        Me.SecondColumnLabel.TabIndex = 17
        Me.SecondColumnLabel.Text = "Ending Col"
        '
        'FirstColumnLabel
        '
        Me.FirstColumnLabel.AutoSize = True
        Me.FirstColumnLabel.Location = New System.Drawing.Point(166, 23)
        Me.FirstColumnLabel.Name = "Label1"
        Me.FirstColumnLabel.Size = New System.Drawing.Size(64, 13)
        Me.FirstColumnLabel.TabIndex = 16
        Me.FirstColumnLabel.Text = "Starting Col"
        '
        'SecondRowLabel
        '
        Me.SecondRowLabel.AutoSize = True
        Me.SecondRowLabel.Location = New System.Drawing.Point(16, 58)
        Me.SecondRowLabel.Name = "Label3"
        Me.SecondRowLabel.Size = New System.Drawing.Size(52, 13)
        Me.SecondRowLabel.TabIndex = 15
        Me.SecondRowLabel.Text = "Ending &Row"
        '
        'FirstRowLabel
        '
        Me.FirstRowLabel.AutoSize = True
        Me.FirstRowLabel.Location = New System.Drawing.Point(16, 31)
        Me.FirstRowLabel.Name = "Label2"
        Me.FirstRowLabel.Size = New System.Drawing.Size(51, 13)
        Me.FirstRowLabel.TabIndex = 14
        Me.FirstRowLabel.Text = "Starting &Row"
        '
        'SecondColumnBox
        '
        Me.SecondColumnBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SecondColumnBox.FormattingEnabled = True
        Me.SecondColumnBox.Location = New System.Drawing.Point(242, 43)
        Me.SecondColumnBox.Name = "cb2ndCol"
        Me.SecondColumnBox.Size = New System.Drawing.Size(68, 21)
        Me.SecondColumnBox.TabIndex = 13
        '
        'FirstColumnBox
        '
        Me.FirstColumnBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FirstColumnBox.FormattingEnabled = True
        Me.FirstColumnBox.Location = New System.Drawing.Point(168, 43)
        Me.FirstColumnBox.Name = "cb1stCol"
        Me.FirstColumnBox.Size = New System.Drawing.Size(68, 21)
        Me.FirstColumnBox.TabIndex = 12
        '
        'SecondRowBox
        '
        Me.SecondRowBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SecondRowBox.FormattingEnabled = True
        Me.SecondRowBox.Location = New System.Drawing.Point(89, 55)
        Me.SecondRowBox.Name = "cb2ndRow"
        Me.SecondRowBox.Size = New System.Drawing.Size(68, 21)
        Me.SecondRowBox.TabIndex = 11
        '
        'FirstRowBox
        '
        Me.FirstRowBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FirstRowBox.FormattingEnabled = True
        Me.FirstRowBox.Location = New System.Drawing.Point(89, 28)
        Me.FirstRowBox.Name = "cb1stRow"
        Me.FirstRowBox.Size = New System.Drawing.Size(68, 21)
        Me.FirstRowBox.TabIndex = 10
        '
        'ucSelectRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.RangeGroup)
        Me.MaximumSize = New System.Drawing.Size(331, 97)
        Me.MinimumSize = New System.Drawing.Size(331, 97)
        Me.Name = "ucSelectRange"
        Me.Size = New System.Drawing.Size(331, 97)
        Me.RangeGroup.ResumeLayout(False)
        Me.RangeGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RangeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SecondColumnLabel As System.Windows.Forms.Label
    Friend WithEvents FirstColumnLabel As System.Windows.Forms.Label
    Friend WithEvents SecondRowLabel As System.Windows.Forms.Label
    Friend WithEvents FirstRowLabel As System.Windows.Forms.Label
    Friend WithEvents SecondColumnBox As System.Windows.Forms.ComboBox
    Friend WithEvents FirstColumnBox As System.Windows.Forms.ComboBox
    Friend WithEvents SecondRowBox As System.Windows.Forms.ComboBox
    Friend WithEvents FirstRowBox As System.Windows.Forms.ComboBox

End Class
