''' <summary>
''' Pays d'application des frais d'écotaxe (table SYMETIX_ECOTAXEP : U_FretSAP, U_Pays). Un frais sans pays s'applique partout.
''' </summary>
Public Class frmEcotaxeFretApplicationCountry
    Inherits System.Windows.Forms.Form

    Friend WithEvents dgPays As System.Windows.Forms.DataGridView
    Friend WithEvents cFretSAP As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cPays As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bOK As System.Windows.Forms.Button

    Public Sub New(ByVal pADOcn As ADODB.Connection)
        InitializeComponent()
        ' The fee list is copied into a List because the combo column needs an IList source; each
        ' cell stores the integer Key and shows the Value text.
        Me.cFretSAP.DataSource = New List(Of KeyValuePair(Of Integer, String))(clsEcotaxe.GetFretsSAPList(pADOcn))
        Me.cFretSAP.DisplayMember = "Value"
        Me.cFretSAP.ValueMember = "Key"
        For Each dr As DataRow In IXVINOR_ClassLib.ADOTools.QueryToDataTable("SELECT ""U_FretSAP"", ""U_Pays"" FROM ""@SYMETIX_ECOTAXEP""", pADOcn, "").Rows
            ' U_FretSAP is converted to Integer so the stored value matches a Key of the combo
            ' list; rows are added in query order.
            Me.dgPays.Rows.Add(CInt(dr("U_FretSAP")), dr("U_Pays").ToString)
        Next
    End Sub

    Private Sub InitializeComponent()
        Me.dgPays = New System.Windows.Forms.DataGridView
        Me.cFretSAP = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.cPays = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.bOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'dgPays
        '
        Me.dgPays.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cFretSAP, Me.cPays})
        Me.dgPays.Location = New System.Drawing.Point(12, 12)
        Me.dgPays.Size = New System.Drawing.Size(400, 250)
        '
        'cFretSAP
        '
        Me.cFretSAP.HeaderText = "Frais SAP"
        Me.cFretSAP.Width = 220
        '
        'cPays
        '
        Me.cPays.HeaderText = "Pays"
        Me.cPays.MaxInputLength = 3
        '
        'bOK
        '
        Me.bOK.Location = New System.Drawing.Point(337, 272)
        Me.bOK.Size = New System.Drawing.Size(75, 23)
        Me.bOK.Text = "Enregistrer"
        '
        'frmEcotaxeFretApplicationCountry
        '
        Me.ClientSize = New System.Drawing.Size(424, 307)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgPays, Me.bOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ecotaxe : pays d'application des frais"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Remplace le contenu de la table par les lignes de la grille, en une transaction.
    ''' </summary>
    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        Dim oUT As SAPbobsCOM.UserTable = SBOTools.SBOcomp.UserTables.Item("SYMETIX_ECOTAXEP")
        Dim i As Integer = 0
        ' Deleting all rows and re-adding the grid rows share one transaction, so a failed Add
        ' leaves the table with its earlier content.
        SBOTools.SBOcomp.StartTransaction()
        SBOTools.SQLExec("DELETE FROM ""@SYMETIX_ECOTAXEP""")
        For Each r As System.Windows.Forms.DataGridViewRow In Me.dgPays.Rows
            If Not r.IsNewRow Then
                ' Codes are renumbered from 1 in grid order, skipping the uncommitted new row;
                ' three filled rows become Code and Name 1, 2 and 3.
                i += 1
                oUT.Code = i.ToString
                oUT.Name = i.ToString
                oUT.UserFields.Fields.Item("U_FretSAP").Value = r.Cells(0).Value
                oUT.UserFields.Fields.Item("U_Pays").Value = CStr(r.Cells(1).Value)
                ' The first failed Add shows its row number, rolls everything back and leaves the
                ' form open so the grid can be corrected.
                If oUT.Add() <> 0 Then
                    MsgBox("Erreur à l'enregistrement de la ligne " & i.ToString & " : " & SBOTools.SBOcomp.GetLastErrorDescription, MsgBoxStyle.Exclamation)
                    SBOTools.SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                    SBOTools.ReleaseComObject(oUT)
                    Exit Sub
                End If
            End If
        Next
        SBOTools.SBOcomp.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
        SBOTools.ReleaseComObject(oUT)
        ' The form closes only after a successful commit.
        Me.Close()
    End Sub
End Class
