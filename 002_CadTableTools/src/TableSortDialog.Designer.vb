<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableSortDialog
    Inherits System.Windows.Forms.Form

    'Le formulaire remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CancelButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.SortColumnsGrid = New System.Windows.Forms.DataGridView
        Me.SortColumnText = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SortDirectionColumn = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.TagColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SortMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ActivateButton = New System.Windows.Forms.Button
        Me.RangeSelector = New CadTableTools.ucSelectRange
        Me.InfoLabel = New System.Windows.Forms.Label
        Me.NaturalSortCheck = New System.Windows.Forms.CheckBox
        CType(Me.SortColumnsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(234, 533)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(100, 33)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(124, 533)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(100, 33)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "Ok"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'SortColumnsGrid
        '
        Me.SortColumnsGrid.AllowUserToAddRows = False
        Me.SortColumnsGrid.AllowUserToDeleteRows = False
        Me.SortColumnsGrid.AllowUserToResizeRows = False
        Me.SortColumnsGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SortColumnsGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.SortColumnsGrid.ColumnHeadersHeight = 30
        Me.SortColumnsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SortColumnText, Me.SortDirectionColumn, Me.TagColumn})
        Me.SortColumnsGrid.Cursor = System.Windows.Forms.Cursors.Default
        Me.SortColumnsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.SortColumnsGrid.Location = New System.Drawing.Point(12, 152)
        Me.SortColumnsGrid.MultiSelect = False
        Me.SortColumnsGrid.Name = "dgSortCols"
        Me.SortColumnsGrid.RowHeadersVisible = False
        Me.SortColumnsGrid.Size = New System.Drawing.Size(322, 338)
        Me.SortColumnsGrid.TabIndex = 1
        '
        'SortColumnText
        '
        Me.SortColumnText.HeaderText = "Sort Column"
        Me.SortColumnText.Name = "colSortColumn"
        Me.SortColumnText.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SortColumnText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.SortColumnText.Width = 120
        '
        'SortDirectionColumn
        '
        Me.SortDirectionColumn.HeaderText = "Sort Direction"
        Me.SortDirectionColumn.Name = "colSortDirection"
        Me.SortDirectionColumn.Width = 150
        '
        'TagColumn
        '
        Me.TagColumn.HeaderText = "Tag"
        Me.TagColumn.Name = "colTag"
        Me.TagColumn.Visible = False
        '
        'ColumnMenu
        '
        Me.ColumnMenu.Name = "mnuSelectColumn"
        Me.ColumnMenu.Size = New System.Drawing.Size(61, 4)
        '
        'SortMenu
        '
        Me.SortMenu.Name = "mnuSelectSort"
        Me.SortMenu.Size = New System.Drawing.Size(61, 4)
        '
        'ActivateButton
        '
        Me.ActivateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActivateButton.Location = New System.Drawing.Point(12, 533)
        Me.ActivateButton.Name = "cmdActivate"
        Me.ActivateButton.Size = New System.Drawing.Size(100, 33)
        Me.ActivateButton.TabIndex = 4
        Me.ActivateButton.Text = "Activation"
        Me.ActivateButton.UseVisualStyleBackColor = True
        Me.ActivateButton.Visible = False
        '
        'RangeSelector
        '
        Me.RangeSelector.Location = New System.Drawing.Point(12, 12)
        Me.RangeSelector.MaximumSize = New System.Drawing.Size(331, 97)
        Me.RangeSelector.MinimumSize = New System.Drawing.Size(331, 97)
        Me.RangeSelector.Name = "ucSelectRange"
        Me.RangeSelector.Size = New System.Drawing.Size(331, 97)
        Me.RangeSelector.TabIndex = 0
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(16, 122)
        Me.InfoLabel.Name = "Label1"
        Me.InfoLabel.Size = New System.Drawing.Size(276, 26)
        Me.InfoLabel.TabIndex = 5
        Me.InfoLabel.Text = "Specify the sorting order:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(You can re-arrange the rows by right clicking o" & _
            "n the sort column)"
        '
        'NaturalSortCheck
        '
        Me.NaturalSortCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NaturalSortCheck.AutoSize = True
        Me.NaturalSortCheck.Location = New System.Drawing.Point(12, 501)
        Me.NaturalSortCheck.Name = "chNaturalSorting"
        Me.NaturalSortCheck.Size = New System.Drawing.Size(138, 17)
        Me.NaturalSortCheck.TabIndex = 6
        Me.NaturalSortCheck.Text = "Use natural sorting order"
        Me.NaturalSortCheck.UseVisualStyleBackColor = True
        '
        'TableSortDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(346, 578)
        Me.Controls.Add(Me.NaturalSortCheck)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.ActivateButton)
        Me.Controls.Add(Me.RangeSelector)
        Me.Controls.Add(Me.SortColumnsGrid)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(362, 800)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(362, 400)
        Me.Name = "TableSortDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FENROTOR Free Sort Table"
        CType(Me.SortColumnsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents SortColumnsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents RangeSelector As ucSelectRange
    Friend WithEvents ColumnMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SortMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ActivateButton As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents SortColumnText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SortDirectionColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents TagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NaturalSortCheck As System.Windows.Forms.CheckBox
End Class
