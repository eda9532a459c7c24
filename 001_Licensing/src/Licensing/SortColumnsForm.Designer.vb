Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SortColumnsForm
    Inherits System.Windows.Forms.Form

    'Die Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.SortGrid = New System.Windows.Forms.DataGridView()
        Me.SortColumnColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SortDirectionColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TagColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SortMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ActivateButton = New System.Windows.Forms.Button()
        Me.RangeSelector = New ucSelectRange()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.NaturalSortingCheck = New System.Windows.Forms.CheckBox()
        CType(Me.SortGrid, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.CancelButton.Text = "Close"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(124, 533)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(100, 33)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "Sort"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'SortGrid
        '
        Me.SortGrid.AllowUserToAddRows = False
        Me.SortGrid.AllowUserToDeleteRows = False
        Me.SortGrid.AllowUserToResizeRows = False
        Me.SortGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SortGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.SortGrid.ColumnHeadersHeight = 30
        Me.SortGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SortColumnColumn, Me.SortDirectionColumn, Me.TagColumn})
        Me.SortGrid.Cursor = System.Windows.Forms.Cursors.Default
        Me.SortGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.SortGrid.Location = New System.Drawing.Point(12, 152)
        Me.SortGrid.MultiSelect = False
        Me.SortGrid.Name = "dgSortCols"
        Me.SortGrid.RowHeadersVisible = False
        Me.SortGrid.Size = New System.Drawing.Size(322, 338)
        Me.SortGrid.TabIndex = 1
        '
        'SortColumnColumn
        '
        Me.SortColumnColumn.HeaderText = "Column"
        Me.SortColumnColumn.Name = "colSortColumn"
        Me.SortColumnColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SortColumnColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.SortColumnColumn.Width = 120
        '
        'SortDirectionColumn
        '
        Me.SortDirectionColumn.HeaderText = "Sort based on"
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
        Me.ActivateButton.Text = "Activate"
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
        Me.InfoLabel.Text = "Type * to sort all column values alphabetically" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & ", type a number to sort after that value."
        '
        'NaturalSortingCheck
        '
        Me.NaturalSortingCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NaturalSortingCheck.AutoSize = True
        Me.NaturalSortingCheck.Location = New System.Drawing.Point(12, 501)
        Me.NaturalSortingCheck.Name = "chNaturalSorting"
        Me.NaturalSortingCheck.Size = New System.Drawing.Size(138, 17)
        Me.NaturalSortingCheck.TabIndex = 6
        Me.NaturalSortingCheck.Text = "Natural text sort order"
        Me.NaturalSortingCheck.UseVisualStyleBackColor = True
        '
        'SortColumnsForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(346, 578)
        Me.Controls.Add(Me.NaturalSortingCheck)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.ActivateButton)
        Me.Controls.Add(Me.RangeSelector)
        Me.Controls.Add(Me.SortGrid)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(362, 800)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(362, 400)
        Me.Name = "SortTableForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sort Table"
        CType(Me.SortGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents SortGrid As System.Windows.Forms.DataGridView
    Friend WithEvents RangeSelector As ucSelectRange
    Friend WithEvents ColumnMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SortMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ActivateButton As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents SortColumnColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SortDirectionColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents TagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NaturalSortingCheck As System.Windows.Forms.CheckBox
End Class
End Namespace
