' Maps one row of tblHistoryReading_Question onto an object holding its three ids, and reads,
' inserts, moves or deletes that row through OLE DB. Each of the four operations opens its own
' connection from clsGeneral.ConnectionString, runs one statement and closes it again, so no
' connection is shared between calls. Load, Save and UpDate copy the current ids into the key
' fields on success, and UpDate later uses that key to find the row; Delete works from the current
' ids only. Any failure is rethrown wrapped with the class name and the operation name.
Imports System.Data.OleDb


''' <summary>
''' One row of tblHistoryReading_Question, identified by its three ids together. Every statement
''' here puts the current field values, and UpDate the key last loaded or saved, into the SQL text
''' with String.Format. Because the fields are UInteger, they format as plain digits.
''' </summary>
Public Class clsHistoryReading_Question
    ''' <summary>
    ''' Current ids: Save inserts them, Delete removes the row they name, Load looks them up and
    ''' UpDate writes them as the new values.
    ''' </summary>
    Private wpidExam As UInteger
    Private wpidReading As UInteger
    Private wpidQuestion As UInteger
    ' The key as last loaded or saved. UpDate finds the row by it, so it can move the row to the
    ' current ids.
    Private wpKeyidExam, wpKeyidReading, wpKeyidQuestion As UInteger

    ''' <summary>
    ''' The placeholders {0} to {2} take idExam, idReading and idQuestion in that order. Load fills
    ''' them with the current ids, so it finds a row only when all three already match one in the
    ''' table.
    ''' </summary>
    Private wpSqlAccessSelect As String = " SELECT " & _
                                          "[idExam] " & _
                                          " ,[idReading] " & _
                                          " ,[idQuestion] " & _
                                          " FROM   tblHistoryReading_Question " & _
                                          " WHERE [idExam] = {0} " & _
                                          " AND [idReading] = {1} " & _
                                          " AND [idQuestion] = {2} "
    Private wpSqlAccessInsert As String = " INSERT INTO tblHistoryReading_Question " & _
                                          " ([idExam] " & _
                                          " ,[idReading] " & _
                                          " ,[idQuestion]) " & _
                                          " VALUES " & _
                                          "( {0} " & _
                                          " ,{1} " & _
                                          " ,{2})"

    ''' <summary>
    ''' {0} to {2} are the new values and {3} to {5} the stored key, so the statement can change any
    ''' of the three ids of the row it finds. Example: key 1,2,3 with idQuestion set to 4 gives SET
    ''' 1,2,4 WHERE 1,2,3.
    ''' </summary>
    Private wpSqlAccessUpdate As String = " UPDATE tblHistoryReading_Question " & _
                                          " SET    [idExam] = {0} " & _
                                          " ,[idReading] = {1} " & _
                                          " ,[idQuestion]  = {2} " & _
                                          " WHERE [idExam] = {3} " & _
                                          " AND [idReading] = {4} " & _
                                          " AND [idQuestion] = {5} "

    ''' <summary>
    ''' Filled with the current ids, not the stored key.
    ''' </summary>
    Private wpSqlAccessDelete As String = " DELETE FROM tblHistoryReading_Question " & _
                                          " WHERE       [idExam] = {0} " & _
                                          " AND         [idReading] = {1} " & _
                                          " AND         [idQuestion]  = {2} "
    ''' <summary>
    ''' Zeroes the current ids. The key fields keep their default of zero, so UpDate on a fresh
    ''' object matches only a row keyed 0,0,0 until Load or Save has run.
    ''' </summary>
    Public Sub New()
        wpidExam = 0
        wpidReading = 0
        wpidQuestion = 0
    End Sub
#Region "Properties"
    Public Property idExam() As UInteger
        Get
            Return wpidExam
        End Get
        Set(ByVal value As UInteger)
            wpidExam = value
        End Set
    End Property

    Public Property idReading() As UInteger
        Get
            Return wpidReading
        End Get
        Set(ByVal value As UInteger)
            wpidReading = value
        End Set
    End Property

    Public Property idQuestion() As UInteger
        Get
            Return wpidQuestion
        End Get
        Set(ByVal value As UInteger)
            wpidQuestion = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Looks up the row whose ids equal the current ones and, if it exists, copies them back and
    ''' makes them the key. When no row matches, the loop body never runs, so the ids and the key
    ''' keep their earlier values and no error is raised.
    ''' </summary>
    Public Sub Load()
        Dim cnnDB As OleDbConnection = Nothing
        Dim cmdDB As OleDbCommand = Nothing
        Dim drdDB As OleDbDataReader = Nothing
        Try
            cnnDB = New OleDbConnection(clsGeneral.ConnectionString)
            cnnDB.Open()
            cmdDB = New OleDbCommand(String.Format(wpSqlAccessSelect, _
                                                    wpidExam, _
                                                    wpidReading, _
                                                    wpidQuestion), cnnDB)
            drdDB = cmdDB.ExecuteReader
            While drdDB.Read
                If drdDB.HasRows Then
                    ' A DBNull column becomes 0. CUInt throws on a negative stored value, which
                    ' lands in the Catch and is rethrown.
                    wpidExam = CUInt(IIf(IsDBNull(drdDB("idExam")), 0, drdDB("idExam")))
                    wpidReading = CUInt(IIf(IsDBNull(drdDB("idReading")), 0, drdDB("idReading")))
                    wpidQuestion = CUInt(IIf(IsDBNull(drdDB("idQuestion")), 0, drdDB("idQuestion")))
                    ' Only a row that was actually read updates the key, and UpDate relies on that
                    ' key to reach this row later.
                    wpKeyidExam = wpidExam : wpKeyidReading = wpidReading : wpKeyidQuestion = wpidQuestion
                End If
            End While
            drdDB.Close()
            drdDB = Nothing
            cmdDB.Dispose()
            cmdDB = Nothing
            cnnDB.Close()
            cnnDB.Dispose()
            cnnDB = Nothing
        Catch ex As Exception
            drdDB = Nothing
            cmdDB = Nothing
            If cnnDB IsNot Nothing AndAlso cnnDB.State = ConnectionState.Open Then
                cnnDB.Dispose()
                cnnDB.Close()
            End If
            cnnDB = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new row from the current ids. A duplicate key or any other database error reaches
    ''' the Catch before the key is copied, so the key still names the previous row.
    ''' </summary>
    Public Sub Save()
        Dim cnnDB As OleDbConnection = Nothing
        Dim cmdDB As OleDbCommand = Nothing
        Try
            cnnDB = New OleDbConnection(clsGeneral.ConnectionString)
            cnnDB.Open()
            cmdDB = New OleDbCommand(String.Format(wpSqlAccessInsert, _
                                                    wpidExam, _
                                                    wpidReading, _
                                                    wpidQuestion), cnnDB)
            cmdDB.ExecuteNonQuery()
            ' From here on the inserted ids are the key, so a following UpDate targets this row.
            wpKeyidExam = wpidExam : wpKeyidReading = wpidReading : wpKeyidQuestion = wpidQuestion
            cmdDB.Dispose()
            cmdDB = Nothing
            cnnDB.Close()
            cnnDB.Dispose()
            cnnDB = Nothing
        Catch ex As Exception
            cmdDB = Nothing
            If cnnDB IsNot Nothing AndAlso cnnDB.State = ConnectionState.Open Then
                cnnDB.Dispose()
                cnnDB.Close()
            End If
            cnnDB = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the row found by the stored key to the current ids. Call it after Load or Save, so
    ''' that the key names an existing row.
    ''' </summary>
    Public Sub UpDate()
        Dim cnnDB As OleDbConnection = Nothing
        Dim cmdDB As OleDbCommand = Nothing
        Try
            cnnDB = New OleDbConnection(clsGeneral.ConnectionString)
            cnnDB.Open()
            cmdDB = New OleDbCommand(String.Format(wpSqlAccessUpdate, _
                                                    wpidExam, _
                                                    wpidReading, _
                                                    wpidQuestion, _
                                                    wpKeyidExam, _
                                                    wpKeyidReading, _
                                                    wpKeyidQuestion), cnnDB)
            cmdDB.ExecuteNonQuery()
            ' The new ids become the key, so a second UpDate with unchanged ids rewrites the same
            ' row. If no row matched the old key, nothing changed in the table, but the key still
            ' moves to the current ids.
            wpKeyidExam = wpidExam : wpKeyidReading = wpidReading : wpKeyidQuestion = wpidQuestion
            cmdDB.Dispose()
            cmdDB = Nothing
            cnnDB.Close()
            cnnDB.Dispose()
            cnnDB = Nothing
        Catch ex As Exception
            cmdDB = Nothing
            If cnnDB IsNot Nothing AndAlso cnnDB.State = ConnectionState.Open Then
                cnnDB.Dispose()
                cnnDB.Close()
            End If
            cnnDB = Nothing
            Throw New Exception(Me.GetType.ToString & ".UpDate: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the current ids, not the key. If the ids were changed after Load and not yet
    ''' written, the delete targets a different row. The key fields are left as they were.
    ''' </summary>
    Public Sub Delete()
        Dim cnnDB As OleDbConnection = Nothing
        Dim cmdDB As OleDbCommand = Nothing
        Try
            cnnDB = New OleDbConnection(clsGeneral.ConnectionString)
            cnnDB.Open()
            cmdDB = New OleDbCommand(String.Format(wpSqlAccessDelete, _
                                                        wpidExam, _
                                                        wpidReading, _
                                                        wpidQuestion), cnnDB)
            cmdDB.ExecuteNonQuery()
            cmdDB.Dispose()
            cmdDB = Nothing
            cnnDB.Close()
            cnnDB.Dispose()
            cnnDB = Nothing
        Catch ex As Exception
            cmdDB = Nothing
            If cnnDB IsNot Nothing AndAlso cnnDB.State = ConnectionState.Open Then
                cnnDB.Dispose()
                cnnDB.Close()
            End If
            cnnDB = Nothing
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub

End Class
