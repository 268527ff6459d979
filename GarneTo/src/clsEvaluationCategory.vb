' Holds one evaluation category row and reads or writes it in tblEvaluationCategory through OLE
' DB, opening and closing a new connection on each call. The caller sets Id before Load, which
' fills the other fields from the matching row. Save inserts Description, TAG and Language as a
' new row, and UpDate rewrites Description and TAG for the row with Id. Delete marks that row out
' of use instead of removing it. The SQL text is kept in per-instance templates filled by
' String.Format, and each failure is rethrown with the type name and method name before the
' message.
Imports System.Data.OleDb
Imports System.Data
Imports GarneTo.clsGeneral

Public Class clsEvaluationCategory

    Private wpId As UInteger
    Public Property Id() As UInteger
        Get
            Return wpId
        End Get
        Set(ByVal value As UInteger)
            wpId = value
        End Set
    End Property

    Private wpDescription As String
    Public Property Description() As String
        Get
            Return wpDescription
        End Get
        Set(ByVal value As String)
            wpDescription = value
        End Set
    End Property

    Private wpTAG As String
    Public Property TAG() As String
        Get
            Return wpTAG
        End Get
        Set(ByVal value As String)
            ' Len of Nothing is 0, so Nothing and empty strings are accepted. "AB" is stored, but
            ' "ABC" throws and leaves the previous TAG in place. Load writes the field directly
            ' and skips this check, while the collection's Load goes through this setter.
            If Len(value) <= 2 Then
                wpTAG = value
            Else
                Throw New Exception("Only are available two Characters")
            End If
        End Set
    End Property

    Private wpLanguage As Int16
    Public Property Language() As Int16
        Get
            Return wpLanguage
        End Get
        Set(ByVal value As Int16)
            wpLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Template for Load, where {0} receives Id. Rows flagged OutOfUse or tagged SM or 00 are
    ''' excluded, so loading such an Id finds no row.
    ''' </summary>
    Private wpSelectCMD As String = " SELECT " & _
                                    "   [IdEvaluationCategory] " & _
                                    " , " & _
                                    "        [Description] " & _
                                    " , " & _
                                    "        [TAG] " & _
                                    " , " & _
                                    "        [Language] " & _
                                    " FROM " & _
                                    "     tblEvaluationCategory " & _
                                    " WHERE " & _
                                    "    [IdEvaluationCategory] = {0} " & _
                                    " AND " & _
                                    "      [OutOfUse] = FALSE " & _
                                    " AND " & _
                                    "      [TAG] NOT IN ('SM', '00') "

    ''' <summary>
    ''' Template for Save. The id column is left to the database, and {2} may be filled with the
    ''' literal Null.
    ''' </summary>
    Private wpInsertCMD As String = " INSERT INTO " & _
                                    "  tblEvaluationCategory " & _
                                    "             ( [Description] " & _
                                    "             , [TAG] " & _
                                    "             , [Language] ) " & _
                                    " VALUES " & _
                                    "      ('{0}', '{1}', {2}) "

    ''' <summary>
    ''' Template for UpDate. It also sets OutOfUse back to FALSE, so updating a row that Delete
    ''' marked puts it back into use. Language is not written.
    ''' </summary>
    Private wpUpdateCMD As String = " UPDATE " & _
                                    "   tblEvaluationCategory " & _
                                    " SET " & _
                                    "      [Description] = '{0}' " & _
                                    " , " & _
                                    "        [TAG] = '{1}' " & _
                                    " , " & _
                                    "        [OutOfUse] = FALSE " & _
                                    " WHERE " & _
                                    "    [IdEvaluationCategory] = {2} "

    ''' <summary>
    ''' Soft delete: the row stays and only OutOfUse is set, which hides it from both select
    ''' templates.
    ''' </summary>
    Private wpDeleteCMD As String = " UPDATE " & _
                                    "       tblEvaluationCategory " & _
                                    " SET " & _
                                    "          [OutOfUse] = TRUE " & _
                                    " WHERE " & _
                                    "        [IdEvaluationCategory] = {0} "


    Public Sub New()
        wpId = 0
        wpDescription = ""
        wpTAG = ""
        wpLanguage = 0
    End Sub

    ''' <summary>
    ''' Only resets the fields to the same defaults as New, since no connection is held between
    ''' calls.
    ''' </summary>
    Public Sub Dispose()
        wpId = 0
        wpDescription = ""
        wpTAG = ""
        wpLanguage = 0
    End Sub

    Public Sub Load()
        Dim cmd As OleDbCommand
        Dim connection As OleDbConnection
        Dim drResults As OleDbDataReader
        Dim sql As String = Me.wpSelectCMD
        sql = String.Format(sql, Me.wpId)
        connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand(sql, connection)
        Try
            connection.Open()
            cmd.CommandType = CommandType.Text

            ' Each returned row overwrites the fields, so the last one wins. With no row, the
            ' fields, Id included, keep the values they had before the call.
            drResults = cmd.ExecuteReader
            With drResults
                Do While .Read
                    ' DBNull becomes 0 or an empty string. IIf returns Object, so the value is
                    ' converted implicitly to the field's type.
                    wpId = IIf(IsDBNull(.Item("IdEvaluationCategory")), 0, .Item("IdEvaluationCategory"))     'IdEvaluationCategory,
                    wpDescription = IIf(IsDBNull(.Item("Description")), "", .Item("Description"))              'Description,
                    wpTAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))                                      'TAG,
                    wpLanguage = IIf(IsDBNull(.Item("Language")), 0, .Item("Language"))                         'Language
                Loop
            End With
            cmd.Dispose()
            connection.Close()
            connection.Dispose()
            connection = Nothing
        Catch ex As Exception
            cmd.Dispose()
            ' Open may have failed, so the connection is closed only if it reached the Open state.
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            connection.Dispose()
            connection = Nothing
            ' The original exception is kept as the inner exception, and the message starts with
            ' the type's full name and ".Load: ".
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    Public Sub Save()
        Dim cmd As OleDbCommand
        Dim connection As OleDbConnection
        Dim sql As String = Me.wpInsertCMD
        ' Single quotes are doubled so that text such as O'Neil stays inside the quoted literal.
        ' Language 0 becomes the literal Null: Description "Oral", TAG "OR", Language 0 gives
        ' VALUES ('Oral', 'OR', Null), while Language 2 ends with 2). Id is not read back after
        ' the insert.
        sql = String.Format(sql, Replace(wpDescription, "'", "''"), Replace(wpTAG, "'", "''"), IIf(wpLanguage = 0, "Null", wpLanguage))
        connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand(sql, connection)
        Try
            connection.Open()
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            connection.Close()
            connection.Dispose()
            connection = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            connection.Dispose()
            connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Sub

    Public Sub UpDate()
        Dim cmd As OleDbCommand
        Dim connection As OleDbConnection
        Dim sql As String = Me.wpUpdateCMD
        ' {2} takes the current Id, so the caller must set or load Id first, because the row is
        ' found only by it.
        sql = String.Format(sql, Replace(wpDescription, "'", "''"), Replace(wpTAG, "'", "''"), wpId)
        connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand(sql, connection)
        Try
            connection.Open()
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            connection.Close()
            connection.Dispose()
            connection = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            connection.Dispose()
            connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".UpDate: " & ex.Message, ex)
        End Try
    End Sub

    Public Sub Delete()
        Dim cmd As OleDbCommand
        Dim connection As OleDbConnection
        Dim sql As String = Me.wpDeleteCMD
        ' Only Id is used, and the in-memory fields stay unchanged after the row is marked.
        sql = String.Format(sql, wpId)
        connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand(sql, connection)
        Try
            connection.Open()
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            connection.Close()
            connection.Dispose()
            connection = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            connection.Dispose()
            connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub

End Class
