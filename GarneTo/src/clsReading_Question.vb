' Represents one link between a reading and a question in tblReading_Question, holding a
' clsReading and a clsQuestion whose Id values are the two key columns. Load, Save, Update and
' Delete each open their own connection, fill a template from New with String.Format and close the
' connection, rethrowing errors with the type and method name prefixed. Load, Save and Update
' record the pair they touched in wpidReadingKey and wpidQuestionKey, and Update finds its row by
' that stored pair, so Load or Save must run before Update can move a link. DeleteBy removes links
' by reading id, by question id, or by both.
Imports System.Data.OleDb
Public Class clsReading_Question

    ' Private members 
    Private wpReading As clsReading
    Private wpQuestion As clsQuestion
    ' The pair as last loaded or saved. Update finds the row by it, so it can move the link to the
    ' current ids.
    Private wpidReadingKey, wpidQuestionKey As UInteger
    ''' <summary>
    ''' Each template leaves its condition as a slot that the calling method fills, and every filter
    ''' here starts from " 1 = 1 " so that each added condition can begin with AND.
    ''' </summary>
    Private wpSelectCommand As String
    Private wpInsertCommand As String
    Private wpUpdateCommand As String
    Private wpDeleteCommand As String

    ' Public properties 
    Public Property Reading() As clsReading
        Get
            Return wpReading
        End Get
        Set(ByVal Value As clsReading)
            wpReading = Value
        End Set
    End Property

    Public Property Question() As clsQuestion
        Get
            Return wpQuestion
        End Get
        Set(ByVal Value As clsQuestion)
            wpQuestion = Value
        End Set
    End Property

    Public Sub New()
        ' Initialize internal members 
        wpSelectCommand = " SELECT idReading, " & _
        "        idQuestion " & _
        " FROM   tblReading_Question " & _
        " WHERE  {0} "

        wpInsertCommand = " INSERT INTO tblReading_Question " & _
        "            (idReading, idQuestion) " & _
        " VALUES     ({0},{1}) "

        ' {0} and {1} are the new ids and {2} the filter on the stored pair; for example, moving
        ' link (3,7) to (3,9) gives SET idReading = 3, idQuestion = 9 WHERE 1 = 1 AND idReading =
        ' 3 AND idQuestion = 7.
        wpUpdateCommand = " UPDATE tblReading_Question " & _
        " SET    idReading = {0} " & _
        " ,      idQuestion = {1} " & _
        " WHERE  {2} "

        wpDeleteCommand = " DELETE FROM tblReading_Question " & _
        " WHERE       {0} "


        ' Create instances of injected properties 
        wpReading = New clsReading
        ' Both parts start as fresh objects, so Reading.Id and Question.Id can be set right away;
        ' after Dispose sets them to Nothing, the other methods throw when they read an Id.
        wpQuestion = New clsQuestion

    End Sub

    ''' <summary>
    ''' Only drops the two part references, since no connection is held between calls.
    ''' </summary>
    Public Sub Dispose()
        wpReading = Nothing
        wpQuestion = Nothing
    End Sub

    ''' <summary>
    ''' Looks up the pair in Reading.Id and Question.Id and, if a row exists, records it as the key
    ''' for Update. When no row matches, the loop never runs and the key keeps its previous value,
    ''' so a miss cannot be told from a hit by the ids alone.
    ''' </summary>
    Public Sub Load()
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcReader As OleDbDataReader = Nothing
        Dim lcQuery As String = ""
        Dim lcFilter As String = " 1 = 1 "

        Try

            ' Build the filter 
            lcFilter = lcFilter & _
                       " AND idReading = " & CStr(wpReading.Id) & _
                       " AND idQuestion = " & CStr(wpQuestion.Id)


            ' Prepare the query 
            lcQuery = wpSelectCommand

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery, lcFilter)

            ' Prepare the command to execute 


            lcConnection = New OleDbConnection(clsGeneral.ConnectionString)
            lcCommand = New OleDbCommand(lcQuery, lcConnection)

            'Open connection. 
            lcConnection.Open()

            ' Execute query. 
            lcReader = lcCommand.ExecuteReader

            With lcReader
                ' The Read method of the OleDbDataReader object moves 
                ' to the next record and returns true if the record was read successfully 
                Do While .Read
                    ' A null id column becomes 0 instead of DBNull reaching the UInteger property.
                    wpReading.Id = IIf(IsDBNull(.Item("idReading")), _
                                       0, .Item("idReading"))
                    wpQuestion.Id = IIf(IsDBNull(.Item("idQuestion")), _
                                       0, .Item("idQuestion"))
                    ' Stamping the key from the row just read lets a later Update find this row
                    ' even after Reading.Id or Question.Id are changed.
                    wpidReadingKey = wpReading.Id : wpidQuestionKey = wpQuestion.Id
                Loop
            End With


            lcReader.Close()
            lcReader = Nothing
            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing
        Catch ex As Exception
            lcReader = Nothing
            lcCommand = Nothing
            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a link for the current pair of ids and then makes that pair the key for Update.
    ''' </summary>
    Public Sub Save()

        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcQuery As String = ""

        Try

            ' Prepare the query 
            lcQuery = wpInsertCommand

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery, _
                       wpReading.Id, _
                       wpQuestion.Id)

            ' Prepare the command to execute 

            lcConnection = New OleDbConnection(clsGeneral.ConnectionString)
            lcCommand = New OleDbCommand(lcQuery, lcConnection)


            'Open connection. 
            lcConnection.Open()

            ' Execute query. 
            lcCommand.ExecuteNonQuery()
            ' This is set only after the insert returns, so a failed insert leaves the old key in
            ' place.
            wpidReadingKey = wpReading.Id : wpidQuestionKey = wpQuestion.Id

            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing

        Catch ex As Exception
            lcCommand = Nothing
            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the link stored under the key pair to the current Reading.Id and Question.Id. If
    ''' neither Load nor Save has run, the key is 0 and 0, and the update matches only a row with
    ''' both ids 0.
    ''' </summary>
    Public Sub Update()
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcQuery As String = ""
        Dim lcFilter As String = " 1 = 1 "

        Try


            ' Build primary key filter 
            lcFilter = lcFilter & _
                       " AND idReading = " & CStr(wpidReadingKey) & " AND idQuestion = " & CStr(wpidQuestionKey)

            ' Prepare the query 
            lcQuery = wpUpdateCommand

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery,
                       wpReading.Id,
                       wpQuestion.Id,
                       lcFilter)

            ' Prepare the command to execute 

            lcConnection = New OleDbConnection(clsGeneral.ConnectionString)
            lcCommand = New OleDbCommand(lcQuery, lcConnection)


            lcCommand.CommandType = CommandType.Text

            'Open connection. 
            lcConnection.Open()

            ' Execute query. 
            lcCommand.ExecuteNonQuery()
            ' The key follows the row to its new ids so that a second Update finds it again; this
            ' runs whenever the command does not throw, even when it changed no row.
            wpidReadingKey = wpReading.Id : wpidQuestionKey = wpQuestion.Id

            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing

        Catch ex As Exception
            lcCommand = Nothing
            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike Update, this filters on the current Reading.Id and Question.Id rather than the stored
    ''' key, so changing either id before Delete targets a different row.
    ''' </summary>
    Public Sub Delete()
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcQuery As String = ""
        Dim lcFilter As String = " 1 = 1 "

        Try

            ' Build primary key filter 
            lcFilter = lcFilter & _
                       " AND idReading = " & CStr(wpReading.Id) & " AND idQuestion = " & CStr(wpQuestion.Id)

            ' Prepare the query 
            lcQuery = wpDeleteCommand

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery, lcFilter)

            ' Prepare the command to execute 

            lcConnection = New OleDbConnection(clsGeneral.ConnectionString)
            lcCommand = New OleDbCommand(lcQuery, lcConnection)


            'Open connection. 
            lcConnection.Open()

            ' Execute query. 
            lcCommand.ExecuteNonQuery()

            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing

        Catch ex As Exception
            lcCommand = Nothing
            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub

    ' This code was added to Delete related records 
    Public Sub DeleteBy(Optional ByVal Reading As Boolean = False, Optional ByVal Question As Boolean = False)
        ' Each flag adds one condition: Reading alone deletes every link of Reading.Id, Question
        ' alone every link of Question.Id, and both delete just that pair.
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcQuery As String = wpDeleteCommand
        Dim lcFilter As String = " 1 = 1 "

        Try

            ' The connection is opened before the filter is built, and it is opened even when
            ' neither flag is set.
            lcConnection = New OleDbConnection(clsGeneral.ConnectionString)
            ' Open connection. 
            lcConnection.Open()

            ' Build user defined filter 

            If Reading Then
                lcFilter = lcFilter & " AND idReading = " & CStr(wpReading.Id)
            End If
            If Question Then
                lcFilter = lcFilter & " AND idQuestion = " & CStr(wpQuestion.Id)
            End If


            ' Prepare the query 
            lcQuery = String.Format(lcQuery, lcFilter)

            ' With neither flag the filter stays " 1 = 1 ", which would match every row, so no
            ' command runs and the call deletes nothing.
            If Reading Or Question Then
                ' Prepare the command to execute 
                lcCommand = New OleDbCommand(lcQuery, lcConnection)
                lcCommand.ExecuteNonQuery()
            End If

            If lcCommand IsNot Nothing Then lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection.Dispose()
            lcConnection = Nothing


        Catch ex As Exception
            If lcCommand IsNot Nothing Then lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            If lcConnection IsNot Nothing Then lcConnection.Dispose()
            lcConnection = Nothing

            ' Only the original message is carried over, after a fixed prefix; the original
            ' exception is not attached as InnerException, unlike in the other methods.
            Throw New Exception("Error borrando registro: " & ex.Message)
        End Try
    End Sub

End Class
