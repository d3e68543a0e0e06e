Imports System.Data.SqlClient

Namespace Conversions

    ''' <summary>
    ''' Shows the destination's ConversionLog table in a grid. The caller sets ServerName and
    ''' DatabaseName, and may hand over an open connection in con; when con is not open the form
    ''' opens its own with the form's Windows-authentication string.
    ''' </summary>
    Public Class frmLog
        Inherits Form

        Friend WithEvents dgvLog As DataGridView
        Friend WithEvents btnClose As Button

        Public Property ServerName As String
        Public Property DatabaseName As String
        Public Property con As SqlConnection

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.dgvLog = New DataGridView()
            Me.btnClose = New Button()
            CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'dgvLog
            '
            Me.dgvLog.Name = "dgvLog"
            Me.dgvLog.Dock = DockStyle.Fill
            Me.dgvLog.ReadOnly = True
            Me.dgvLog.AllowUserToAddRows = False
            Me.dgvLog.AllowUserToDeleteRows = False
            Me.dgvLog.TabIndex = 0
            '
            'btnClose
            '
            Me.btnClose.Name = "btnClose"
            Me.btnClose.Text = "Close"
            Me.btnClose.Dock = DockStyle.Bottom
            Me.btnClose.Height = 30
            Me.btnClose.TabIndex = 1
            Me.btnClose.DialogResult = DialogResult.Cancel
            '
            'frmLog
            '
            Me.ClientSize = New Size(900, 500)
            ' The grid is added first so the docked button takes its strip before the grid fills the rest.
            Me.Controls.Add(Me.dgvLog)
            Me.Controls.Add(Me.btnClose)
            Me.CancelButton = Me.btnClose
            Me.Name = "frmLog"
            Me.Text = "Conversion Log"
            Me.StartPosition = FormStartPosition.CenterParent
            CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
        End Sub

        Private Sub frmLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Dim sql As String = "SELECT LogId, DocID, DocNumber, ConversionSection, [Type], EventTime, ActionTaken, Corrected, Comment, OriginalValue, NewValue, [Exception], InnerException FROM ConversionLog ORDER BY LogId"
            Dim dt As New DataTable
            Try
                If con IsNot Nothing AndAlso con.State = ConnectionState.Open Then
                    Using da As New SqlDataAdapter(sql, con)
                        da.Fill(dt)
                    End Using
                Else
                    ' Same template as the form's other destination connections.
                    Using logCon As New SqlConnection(Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", DatabaseName), "[server]", ServerName))
                        logCon.Open()
                        Using da As New SqlDataAdapter(sql, logCon)
                            da.Fill(dt)
                        End Using
                    End Using
                End If
                dgvLog.DataSource = dt
                Me.Text = "Conversion Log (" & dt.Rows.Count.ToString & " entries)"
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Conversion Log", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
            Me.Close()
        End Sub

    End Class

End Namespace
