Option Strict On
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonUpdate As System.Windows.Forms.Button
    Friend WithEvents ButtonInsert As System.Windows.Forms.Button
    Friend WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection

    'Form overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ButtonInsert = New System.Windows.Forms.Button
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection
        Me.ButtonUpdate = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ButtonInsert
        '
        Me.ButtonInsert.Location = New System.Drawing.Point(80, 24)
        Me.ButtonInsert.Name = "ButtonInsert"
        Me.ButtonInsert.Size = New System.Drawing.Size(176, 40)
        Me.ButtonInsert.TabIndex = 0
        Me.ButtonInsert.Text = "Esempio query di inserimento"
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(80, 80)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(176, 40)
        Me.ButtonUpdate.TabIndex = 1
        Me.ButtonUpdate.Text = "Esempio query di Aggiornamento"
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Location = New System.Drawing.Point(80, 136)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(176, 40)
        Me.ButtonDelete.TabIndex = 2
        Me.ButtonDelete.Text = "Esempio query di Cancellazione"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(320, 217)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonDelete, Me.ButtonUpdate, Me.ButtonInsert})
        Me.Name = "Form1"
        Me.Text = "Esempi di accesso ai dati"
        Me.ResumeLayout(False)

    End Sub

End Class
