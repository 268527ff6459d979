' Keeps one reading text and its numeric id, and moves them between memory and the tblReading and
' tblReading_Question tables through OLE DB. Each database method opens its own connection from
' clsGeneral.ConnectionString and fills one of the SQL templates built in New with String.Format.
' It then runs the command and closes the connection, and on error it closes what it opened and
' rethrows with the type and method name prefixed. The Id, Reading and IdQuestion values are the
' shared state: Load, Update and Delete need Id set first, SaveReturnMax fills Id after an insert,
' and the link methods pair Id with IdQuestion.
Imports System.Data.OleDb
Public Class clsReading


    ' Private members  
    Private wpId As UInteger
    Private wpReading As String
    ''' <summary>
    ''' Question id read only by SaveReading_Question and Delete_Reading_Question; every other
    ''' method ignores it.
    ''' </summary>
    Private wpIdQuestion As UInteger
    Private wpInsertQry As String
    Private wpDeleteQry As String
    Private wpDeleteQry_Reading_Question As String
    Private wpUpdateQry As String
    Private wpSelectQry As String
    Private wpSelectQryMax As String
    Private wpInsertQryReading_Questions As String

    Private wpSelectBy As String

    ' Public properties 

    Public Property Id() As UInteger
        Get
            Return wpId
        End Get
        Set(ByVal Value As UInteger)
            wpId = value
        End Set
    End Property

    Public Property Reading() As String
        Get
            Return wpReading
        End Get
        Set(ByVal Value As String)
            wpReading = value
        End Set
    End Property

    Public Property IdQuestion() As UInteger
        Get
            Return wpIdQuestion
        End Get
        Set(ByVal Value As UInteger)
            wpIdQuestion = value
        End Set
    End Property

    ' Public methods 
    Public Sub New()
        wpInsertQry = " INSERT INTO tblReading " & _
                                          " ([Reading]) " & _
                                   " VALUES ('{0}') "
        ' Deleting a reading only flags its row with OutOfUse, so the row stays in the table while
        ' wpSelectQry and wpSelectQryMax skip it.
        wpDeleteQry = " UPDATE    tblReading " & _
                         " SET       [OutOfUse] = TRUE " & _
                         " WHERE     [idReading] = {0}"

        ' Unlike wpDeleteQry, this removes the link row outright; {0} is the reading id and {1}
        ' the question id.
        wpDeleteQry_Reading_Question = " DELETE   FROM tblReading_Question " & _
                                      " WHERE     [idReading] = {0} AND [idQuestion] = {1} "

        wpUpdateQry = " UPDATE tblReading " & _
                         " SET  [Reading] = '{0}' " & _
                         " WHERE [idReading] = {1} "


        wpSelectQry = " SELECT    [idReading], [Reading] " & _
                       " FROM      tblReading " & _
                       " WHERE     [idReading] = {0} " & _
                       " AND       [OutOfUse] = FALSE "
        ' Returns the highest id among readings not flagged OutOfUse under the alias Reading,
        ' which SaveReturnMax reads back as the new id.
        wpSelectQryMax = " SELECT  Max ([idReading]) as Reading " & _
                       " FROM    tblReading " & _
                       " WHERE   [OutOfUse] = FALSE "

        wpInsertQryReading_Questions = " INSERT INTO tblReading_Question " & _
                                          " ([idReading], [idQuestion]) " & _
                                   " VALUES ({0},{1}) "

        ' {0} takes a whole condition rather than a single value, so the caller builds the WHERE
        ' text; LoadBy passes " 1 = 1 AND Reading = '...'".
        wpSelectBy = " SELECT  [idReading] " & _
             "  ,       [Reading] " & _
             " FROM    tblReading " & _
             " WHERE   {0} "

        ' Id 0 marks an instance that has not been loaded or saved yet.
        wpId = 0
        wpReading = ""
    End Sub

    ''' <summary>
    ''' Only resets Id and Reading to their starting values, since no database objects are held
    ''' between calls; Load's error path calls it so that a failed load leaves Id at 0 and Reading
    ''' empty.
    ''' </summary>
    Public Sub Dispose()
        wpId = 0
        wpReading = ""
    End Sub

    ''' <summary>
    ''' Copies the text of the active row whose id is wpId into Reading, so Id must be set first. If
    ''' no active row matches, the loop never runs and Reading keeps its old value.
    ''' </summary>
    Public Sub Load()

        Dim lcCommand As OleDbCommand
        Dim lcConnection As OleDbConnection
        Dim lcReader As OleDbDataReader

        Dim lcQuery As String = wpSelectQry

        ' wpId is a UInteger, so only digits reach the SQL; for example Id 42 gives WHERE
        ' [idReading] = 42.
        lcQuery = String.Format(lcQuery, wpId.ToString)

        lcConnection = New OleDbConnection( _
           clsGeneral.ConnectionString)
        lcCommand = New OleDbCommand(lcQuery, lcConnection)

        Try
            lcConnection.Open()
            lcCommand.CommandType = CommandType.Text
            lcReader = lcCommand.ExecuteReader
            ' Load the properties 
            With lcReader
                Do While .Read
                    ' A null Reading column becomes an empty string, so the String field never
                    ' receives DBNull.
                    wpReading = IIf(IsDBNull(.Item("Reading")), "", .Item("Reading"))
                Loop
                .Close()
            End With
            lcConnection.Close()
            lcConnection.Dispose()
            lcConnection = Nothing
        Catch ex As Exception
            Dispose()
            lcReader = Nothing
            lcCommand.Dispose()
            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection.Dispose()
            lcConnection = Nothing
            ' The original exception stays attached as InnerException, and the message gains the
            ' full type name and the method name.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds a reading by its exact text and fills Id and Reading from the match. With no match
    ''' both fields stay as they were; with several matches the last row read wins. The template has
    ''' no OutOfUse condition, so flagged rows can match as well.
    ''' </summary>
    Public Sub LoadBy(ByVal prmReadingText As String)
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcReader As OleDbDataReader = Nothing
        Dim lcQuery As String
        Dim lcFilter As String = " 1 = 1 "

        lcQuery = ""

        Try

            ' Doubling each single quote keeps the text inside the quoted literal, so it's becomes
            ' it''s; a Nothing argument throws here and is wrapped by the Catch.
            prmReadingText = prmReadingText.Replace("'", "''")
            lcFilter = lcFilter & _
                        " AND Reading = '" & prmReadingText & "'"


            ' Prepare the query 
            lcQuery = wpSelectBy

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery, lcFilter)

            ' Prepare the command to execute 
            lcConnection = New OleDbConnection(clsGeneral.ConnectionString)
            lcCommand = New OleDbCommand(lcQuery, lcConnection)
            lcCommand.CommandType = CommandType.Text
            'Open connection. 
            lcConnection.Open()
            ' Execute query. 
            lcReader = lcCommand.ExecuteReader
            ' Load the properties 
            With lcReader
                Do While .Read
                    ' A null id maps to 0, the same value New uses for an unsaved reading.
                    wpId = IIf(IsDBNull(.Item("idReading")), 0, .Item("idReading"))
                    wpReading = IIf(IsDBNull(.Item("Reading")), "", .Item("Reading"))
                Loop
            End With

            lcReader.Close()
            lcReader = Nothing
            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing

        Catch ex As Exception
            If lcReader IsNot Nothing Then lcReader.Close()
            lcReader = Nothing
            If lcCommand IsNot Nothing Then lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then lcConnection.Close()
            lcConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Inserts Reading as a new row, then reads the highest active id on the same open connection
    ''' and stores it in Id as well as returning it. That maximum matches the new row only while ids
    ''' rise with each insert and no other insert runs between the two commands.
    ''' </summary>
    Public Function SaveReturnMax() As UInteger
        Dim lcCommand As OleDbCommand
        Dim lcConnection As OleDbConnection
        Dim lcReader As OleDbDataReader

        Dim lcQuery As String = wpInsertQry

        ' Quotes are doubled as in LoadBy, so a text such as it's is stored as typed.
        lcQuery = String.Format(lcQuery,
                   Replace(wpReading, "'", "''"))

        lcConnection = New OleDbConnection(
           clsGeneral.ConnectionString)

        lcCommand = New OleDbCommand(lcQuery, lcConnection)

        Try
            lcConnection.Open()
            lcCommand.CommandType = CommandType.Text
            lcCommand.ExecuteNonQuery()
            lcCommand.Dispose()

            ' The insert command is disposed first, and a second command reuses the connection,
            ' which is still open.
            lcCommand = New OleDbCommand(wpSelectQryMax, lcConnection)
            lcCommand.CommandType = CommandType.Text

            lcReader = lcCommand.ExecuteReader
            With lcReader
                ' Here the column alias Reading holds the max id rather than text, and it is
                ' converted straight into the UInteger wpId.
                Do While .Read
                    ' Load the properties 
                    wpId = .Item("Reading")
                Loop
                .Close()
            End With

            lcConnection.Close()
            lcConnection.Dispose()
            lcConnection = Nothing
            Return wpId

        Catch ex As Exception
            lcCommand.Dispose()
            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection.Dispose()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one link row pairing Id with IdQuestion, so both must be set first; Id can come from
    ''' SaveReturnMax or LoadBy.
    ''' </summary>
    Public Sub SaveReading_Question()

        Dim lcCommand As OleDbCommand
        Dim lcConnection As OleDbConnection

        ' Both values are UIntegers, so the VALUES list holds only numbers; for example Id 12 and
        ' IdQuestion 5 give VALUES (12,5).
        Dim lcQuery As String = wpInsertQryReading_Questions
        ' Complete the query using the String.Format function 
        lcQuery = String.Format(lcQuery,
                   wpId,
                   wpIdQuestion)
        lcConnection = New OleDbConnection(
           clsGeneral.ConnectionString)


        lcCommand = New OleDbCommand(lcQuery, lcConnection)

        Try
            'Open connection. 
            lcConnection.Open()
            ' Execute query. 
            lcCommand.CommandType = CommandType.Text
            lcCommand.ExecuteNonQuery()
            lcCommand.Dispose()
            lcConnection.Close()
            lcConnection.Dispose()
            lcConnection = Nothing
        Catch ex As Exception
            lcCommand.Dispose()
            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection.Dispose()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the text of the row with id wpId. There is no OutOfUse condition, so a flagged
    ''' row is updated too, and an Id with no row changes nothing and raises no error.
    ''' </summary>
    Public Sub Update()
        Dim lcCommand As OleDbCommand
        Dim lcConnection As OleDbConnection

        Dim lcQuery As String = wpUpdateQry

        ' Complete the query using the String.Format function 
        lcQuery = String.Format(lcQuery,
                   Replace(wpReading, "'", "''"),
                    wpId.ToString)

        lcConnection = New OleDbConnection(
           clsGeneral.ConnectionString)


        lcCommand = New OleDbCommand(lcQuery, lcConnection)
        Try
            lcConnection.Open()
            lcCommand.CommandType = CommandType.Text
            lcCommand.ExecuteNonQuery()
            lcCommand.Dispose()
            lcConnection.Close()
            lcConnection.Dispose()
            lcConnection = Nothing
        Catch ex As Exception
            lcCommand.Dispose()
            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection.Dispose()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Update: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Soft-deletes the reading with id wpId by setting OutOfUse; its link rows in
    ''' tblReading_Question are left in place, and Delete_Reading_Question removes those one pair at
    ''' a time.
    ''' </summary>
    Public Sub Delete()

        Dim lcCommand As OleDbCommand
        Dim lcConnection As OleDbConnection

        Dim lcQuery As String = wpDeleteQry

        lcQuery = String.Format(lcQuery, wpId.ToString)

        lcConnection = New OleDbConnection(
           clsGeneral.ConnectionString)

        lcCommand = New OleDbCommand(lcQuery, lcConnection)

        Try
            lcConnection.Open()
            lcCommand.CommandType = CommandType.Text
            lcCommand.ExecuteNonQuery()
            lcCommand.Dispose()
            lcConnection.Close()
            lcConnection.Dispose()
            lcConnection = Nothing
        Catch ex As Exception
            lcCommand.Dispose()
            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection.Dispose()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the link row for the pair Id and IdQuestion; for example Id 12 and IdQuestion 5 give
    ''' WHERE [idReading] = 12 AND [idQuestion] = 5. If no such pair exists, nothing changes.
    ''' </summary>
    Public Sub Delete_Reading_Question()

        Dim lcCommand As OleDbCommand
        Dim lcConnection As OleDbConnection

        Dim lcQuery As String = wpDeleteQry_Reading_Question

        lcQuery = String.Format(lcQuery, wpId.ToString, IdQuestion)

        lcConnection = New OleDbConnection(
           clsGeneral.ConnectionString)

        lcCommand = New OleDbCommand(lcQuery, lcConnection)

        Try
            lcConnection.Open()
            lcCommand.CommandType = CommandType.Text
            lcCommand.ExecuteNonQuery()
            lcCommand.Dispose()
            lcConnection.Close()
            lcConnection.Dispose()
            lcConnection = Nothing
        Catch ex As Exception
            lcCommand.Dispose()
            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection.Dispose()
            lcConnection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try

    End Sub


End Class
