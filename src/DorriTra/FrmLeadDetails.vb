' A Windows form that edits or creates one lead row in the LDetails table from its text and combo
' boxes. The update button writes the form's fields back to the row whose QID equals the Lead ID
' box. The add button checks the Lead ID, date and names, reads the current highest SrNo and
' inserts a new row numbered one above it. After a successful save, either handler closes the form
' and makes FrmIMDataMGR reload its grid by clicking that form's load button.
Imports System.Data.SqlClient

Namespace DorriTra
Public Class FrmLeadDetails
    Private Sub FrmLeadDetails_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Closes the form without saving anything.
    ''' </summary>
    Private Sub Label2_Click(sender As Object, e As EventArgs)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Overwrites eleven columns of the row whose QID matches TxtLID. Date, SrNo and product are
    ''' left untouched. If no row matches, ExecuteNonQuery affects zero rows, and the form still
    ''' closes and refreshes without any message.
    ''' </summary>
    Private Sub BtnUpdateRecord_Click(sender As Object, e As EventArgs) Handles BtnUpdateRecord.Click

        ' The Using disposes the connection even when the Catch block leaves early with Exit Sub.
        Using myConnection As New SqlConnection(GlobalVariables.ConnectionString)
            Try

                Dim updateString As String = "Update LDetails Set " &
                                                    "BName=@BName, " &
                                                    "CompName=@CompName, " &
                                                    "BCity=@BCity, " &
                                                    "BState=@BState, " &
                                                    "BCountry=@BCountry, " &
                                                    "Mob=@Mob, " &
                                                    "LType=@LType," &
                                                    "BEmail=@BEmail," &
                                                    "Remark1=@Remarks1," &
                                                    "Remark2=@Remarks2," &
                                                    "Status=@LeadStatus " &
                                                    "Where QID=@QID"

                ' Opening inside the Try means a failed connection is also logged and shown,
                ' rather than escaping the handler.
                myConnection.Open()

                Using mycommand As New SqlCommand(updateString, myConnection)
                    mycommand.Parameters.AddWithValue("@BName", TxtBuyer.Text)
                    mycommand.Parameters.AddWithValue("@CompName", TxtCompany.Text)
                    mycommand.Parameters.AddWithValue("@BCity", TxtCity.Text)
                    mycommand.Parameters.AddWithValue("@BState", TxtState.Text)
                    mycommand.Parameters.AddWithValue("@BCountry", TxtCountry.Text)
                    mycommand.Parameters.AddWithValue("@Mob", TxtMobile.Text)
                    mycommand.Parameters.AddWithValue("@LType", CmbType.Text)
                    mycommand.Parameters.AddWithValue("@BEmail", TxteMail.Text)
                    mycommand.Parameters.AddWithValue("@Remarks1", TextRemark1.Text)
                    mycommand.Parameters.AddWithValue("@Remarks2", TextRemark2.Text)
                    mycommand.Parameters.AddWithValue("@LeadStatus", ComboStatus.Text)
                    mycommand.Parameters.AddWithValue("@QID", TxtLID.Text)
                    mycommand.ExecuteNonQuery()
                    mycommand.Dispose()
                End Using
            Catch ex As Exception
                PubFunctions.LogError(ex)
                MessageBox.Show(ex.Message)
                ' The form stays open with the edits, so the user can correct them and try again.
                Exit Sub
            Finally
                myConnection.Close()
            End Try
        End Using

        ' This is reached only when the update did not throw, because the Catch block exits first.
        Me.Close()

        ' The manager form is reached through its default instance. Clicking its load button
        ' re-reads the table so the edited values appear in the grid.
        FrmIMDataMGR.ADGV2.Refresh()
        FrmIMDataMGR.BtnLoadData.PerformClick()

    End Sub

    ''' <summary>
    ''' Builds a new lead from the form's fields and inserts it with the next free SrNo. Nothing
    ''' here catches database errors, so a failure leaves the handler before the form closes.
    ''' </summary>
    Private Sub BtnAddRecord_Click(sender As Object, e As EventArgs) Handles BtnAddRecord.Click

        ' An empty or non-numeric Lead ID, or a date Date.Parse cannot read in the current
        ' culture, is refused with a message before anything is read.
        If Not IsNumeric(TxtLID.Text) OrElse Not IsDate(TxtDate.Text) Then
            MessageBox.Show("Please enter a numeric Lead ID and a valid Date to save the record!")
            Exit Sub
        End If
        ' Uses Visual Basic's implicit string-to-Long conversion. A decimal such as 12.7 passes
        ' IsNumeric and becomes 13 here.
        Dim LID As Long = TxtLID.Text
        Dim LeadDate As Date = Date.Parse(TxtDate.Text)
        Dim BName As String = TxtBuyer.Text
        Dim CompName As String = TxtCompany.Text

        ' Uses non-short-circuit And, so a record is refused only when both names are blank. A
        ' buyer name with an empty company name is accepted.
        If BName = "" And CompName = "" Then
            MessageBox.Show("Please enter the Buyer Name and Company Name to save the record!")
            Exit Sub
        End If

        Dim BMob As String = TxtMobile.Text
        Dim BEmail As String = TxteMail.Text
        Dim BCity As String = TxtCity.Text
        Dim BState As String = TxtState.Text
        Dim BCountry As String = TxtCountry.Text
        Dim LType As String = CmbType.Text
        Dim ProdName As String = TxtProduct.Text
        ' The four columns that have no box on this form are filled with the literal "NA".
        Dim BAddress As String = "NA"
        Dim AltEMail As String = "NA"
        Dim AltMob As String = "NA"
        Dim BReceiver As String = "NA"
        Dim Remark1 As String = TextRemark1.Text
        Dim Remark2 As String = TextRemark2.Text
        Dim Status As String = ComboStatus.Text

        ' Define the SQL query to get the max SrNo from the LDetails table
        Dim getMaxSrNoQuery As String = "SELECT TOP 1 SrNo FROM LDetails ORDER BY SrNo DESC"

        Using connection As New SqlConnection(GlobalVariables.ConnectionString)
            connection.Open()

            ' Execute the query to get the max SrNo
            Dim command As New SqlCommand(getMaxSrNoQuery, connection)
            ' ExecuteScalar returns Nothing when the table has no rows, which makes the next SrNo
            ' 1. If the highest SrNo is 41, the new row gets 42.
            Dim maxSrNo As Object = command.ExecuteScalar()

            ' Calculate the next SrNo
            Dim nextSrNo As Integer = If(maxSrNo IsNot Nothing, CInt(maxSrNo) + 1, 1)


            ' Define the SQL query to insert the data into the LDetails table
            Dim insertQuery As String = "INSERT INTO LDetails (QID, SrNo, LeadDate, BName, CompName, Mob, BEmail, BCity, BState, BCountry, LType, ProdName, BAddress, AltEMail, AltMob, BReceiver, Remark1, Remark2, Status) VALUES (@QID, @SrNo, @LeadDate, @BName, @CompName, @Mob, @BEmail, @BCity, @BState, @BCountry, @LType, @ProdName, @BAddress, @AltEMail, @AltMob, @BReceiver, @Remark1, @Remark2, @Status)"

            ' Create a new SqlCommand object with the insert query and the connection object
            Using command2 As New SqlCommand(insertQuery, connection)
                ' Add the data to the insert query as parameters
                command2.Parameters.AddWithValue("@QID", LID)
                ' The SrNo comes from the earlier SELECT on the same open connection, not from the
                ' database at insert time.
                command2.Parameters.AddWithValue("@SrNo", nextSrNo)
                command2.Parameters.AddWithValue("@LeadDate", LeadDate)
                command2.Parameters.AddWithValue("@BName", BName)
                command2.Parameters.AddWithValue("@CompName", CompName)
                command2.Parameters.AddWithValue("@Mob", BMob)
                command2.Parameters.AddWithValue("@BEmail", BEmail)
                command2.Parameters.AddWithValue("@BCity", BCity)
                command2.Parameters.AddWithValue("@BState", BState)
                command2.Parameters.AddWithValue("@BCountry", BCountry)
                command2.Parameters.AddWithValue("@LType", LType)
                command2.Parameters.AddWithValue("@ProdName", ProdName)
                command2.Parameters.AddWithValue("@BAddress", BAddress)
                command2.Parameters.AddWithValue("@AltEMail", AltEMail)
                command2.Parameters.AddWithValue("@AltMob", AltMob)
                command2.Parameters.AddWithValue("@BReceiver", BReceiver)
                command2.Parameters.AddWithValue("@Remark1", Remark1)
                command2.Parameters.AddWithValue("@Remark2", Remark2)
                command2.Parameters.AddWithValue("@Status", Status)


                ' Execute the insert query
                command2.ExecuteNonQuery()

                ' The message and close run only after ExecuteNonQuery returns without an
                ' exception.
                MessageBox.Show("Mannual Record added successfully to the Lead Table!")
                Me.Close()
            End Using

        End Using

        ' Runs after the connection is disposed, so the manager's reload reads a table that
        ' already includes the new row.
        FrmIMDataMGR.ADGV2.Refresh()
        FrmIMDataMGR.BtnLoadData.PerformClick()
    End Sub
End Class
End Namespace
