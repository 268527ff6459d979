' Maps one row of tblAnswer onto an in-memory answer object and moves it to and from the database
' over OLE DB. The property fields hold the row's values. Load, both LoadBy overloads, Save,
' Update and Delete each open their own connection from clsGeneral.ConnectionString, fill one of
' the SQL templates with String.Format, run it, and close everything before returning or
' rethrowing. Id must be set before Load, Update or Delete, because those templates filter on it;
' Save does not set Id but returns the key it reads back. Delete only flags the row OutOfUse, so
' retired answers stay in the table and can still be loaded.
Imports System.Data.OleDb

Public Class clsAnswer

#Region "Properties"

    ''' <summary>
    ''' Row key used in the WHERE clause of Load, Update and Delete; only the LoadBy overloads
    ''' assign it from the database, and Save leaves it unchanged.
    ''' </summary>
    Private wpId As UInt32 = 0

    Public Property Id() As UInt32
        Get
            Id = wpId
        End Get
        Set(ByVal Value As UInt32)
            wpId = Value
        End Set
    End Property
    ''' <summary>
    ''' Created up front so Load and LoadBy can write its Id directly; only that Id is read or
    ''' written here, and Save and Update read it, so the property must not be set to Nothing before
    ''' them.
    ''' </summary>
    Private wpQuestion As New clsQuestion

    Public Property Question() As clsQuestion
        Get
            Question = wpQuestion
        End Get
        Set(ByVal Value As clsQuestion)
            wpQuestion = Value
        End Set
    End Property
    Private wpAnswerText As String = ""

    Public Property AnswerText() As String
        Get
            ' The getter writes the decoded text back into the field, so after any read the field
            ' holds a plain "+" again. This is why Save and Update encode "+" to "&plus;" once
            ' more when they build their SQL.
            wpAnswerText = wpAnswerText.Replace("&plus;", "+")
            AnswerText = wpAnswerText
        End Get
        Set(ByVal Value As String)
            ' Text assigned through this setter never keeps "¬" or "°", which become spaces, and
            ' "+" is stored as "&plus;". Values read from the database go straight into the field
            ' and skip this step.
            Value = Value.Replace("¬", " ")
            Value = Value.Replace("°", " ")
            Value = Value.Replace("+", "&plus;")
            wpAnswerText = Value
        End Set
    End Property
    Private wpCorrectAnswer As Boolean = False

    Public Property CorrectAnswer() As Boolean
        Get
            CorrectAnswer = wpCorrectAnswer
        End Get
        Set(ByVal Value As Boolean)
            wpCorrectAnswer = Value
        End Set
    End Property
    Private wpOutOfUse As Boolean = False

    Public Property OutOfUse() As Boolean
        Get
            OutOfUse = wpOutOfUse
        End Get
        Set(ByVal Value As Boolean)
            wpOutOfUse = Value
        End Set
    End Property
    Private wpIncludesVideo As Boolean = False

    Public Property IncludesVideo() As Boolean
        Get
            IncludesVideo = wpIncludesVideo
        End Get
        Set(ByVal Value As Boolean)
            wpIncludesVideo = Value
        End Set
    End Property
    Private wpIncludesAudio As Boolean = False

    Public Property IncludesAudio() As Boolean
        Get
            IncludesAudio = wpIncludesAudio
        End Get
        Set(ByVal Value As Boolean)
            wpIncludesAudio = Value
        End Set
    End Property
    Private wpIncludesImage As Boolean = False

    Public Property IncludesImage() As Boolean
        Get
            IncludesImage = wpIncludesImage
        End Get
        Set(ByVal Value As Boolean)
            wpIncludesImage = Value
        End Set
    End Property
    ''' <summary>
    ''' Byte range is 0 to 255; a stored PairUnion or Sequence above 255 cannot be converted when
    ''' loading and makes the load fail.
    ''' </summary>
    Private wpPairUnion As Byte = 0

    Public Property PairUnion() As Byte
        Get
            PairUnion = wpPairUnion
        End Get
        Set(ByVal Value As Byte)
            wpPairUnion = Value
        End Set
    End Property
    Private wpSequence As Byte = 0

    Public Property Sequence() As Byte
        Get
            Sequence = wpSequence
        End Get
        Set(ByVal Value As Byte)
            wpSequence = Value
        End Set
    End Property
    ''' <summary>
    ''' Written to and read from the AnswerImage column; unlike AnswerText it gets no character
    ''' replacement, only quote doubling when written.
    ''' </summary>
    Private wpMedia As String = ""

    Public Property Media() As String
        Get
            Media = wpMedia
        End Get
        Set(ByVal Value As String)
            wpMedia = Value
        End Set
    End Property

#End Region

#Region "Queries"

    ''' <summary>
    ''' Placeholders match the Save arguments in order: {1} and {9} are quoted text, the Boolean
    ''' slots {2} to {6} receive True or False unquoted, and the rest are plain numbers.
    ''' </summary>
    Private wpInsertQry As String = " INSERT INTO tblAnswer " & _
                                    " ([idQuestion],[AnswerText],[CorrectAnswer],[OutOfUse],[IncludesVideo],[IncludesAudio]," & _
                                    "[IncludesImage],[PairUnion],[Sequence],[AnswerImage]) " & _
                                    " VALUES ({0},'{1}',{2},{3},{4},{5},{6},{7},{8},'{9}') "

    ''' <summary>
    ''' Soft delete: the row is kept and only its OutOfUse flag is set.
    ''' </summary>
    Private wpDeleteQry As String = " UPDATE tblAnswer " & _
                                    " SET [OutOfUse] = TRUE " & _
                                    " WHERE [idAnswer] = {0}"

    ''' <summary>
    ''' Every column is rewritten, OutOfUse included, so an Update after Delete writes back whatever
    ''' OutOfUse holds in memory; {10} is the key.
    ''' </summary>
    Private wpUpdateQry As String = " UPDATE tblAnswer " & _
                                    " SET [idQuestion] = {0} , [AnswerText] = '{1}' , [CorrectAnswer] = {2} , " & _
                                    "[OutOfUse] = {3} , [IncludesVideo] = {4} , [IncludesAudio] = {5} , [IncludesImage] = {6}, " & _
                                    " [PairUnion] = {7}, " & _
                                    " [Sequence] = {8}, " & _
                                    " [AnswerImage] = '{9}' " & _
                                    " WHERE [idAnswer] = {10} "


    ''' <summary>
    ''' idAnswer is not selected because Load already filters on the Id it holds.
    ''' </summary>
    Private wpSelectQry As String = " SELECT [idQuestion], [AnswerText], [CorrectAnswer], [OutOfUse], [IncludesVideo], " & _
                                    "[IncludesAudio], [IncludesImage], [PairUnion], [Sequence], [AnswerImage] " & _
                                    " FROM tblAnswer " & _
                                    " WHERE [idAnswer] = {0} "

    ''' <summary>
    ''' {0} receives the whole WHERE body built by the LoadBy overloads.
    ''' </summary>
    Private wpSelectBy As String = _
        " SELECT [idAnswer] " & _
        " ,      [idQuestion] " & _
        " ,      [AnswerText] " & _
        " ,      [CorrectAnswer] " & _
        " ,      [OutOfUse] " & _
        " ,      [IncludesVideo] " & _
        " ,      [IncludesAudio] " & _
        " ,      [IncludesImage] " & _
        " ,      [PairUnion] " & _
        " ,      [Sequence] " & _
        " ,      [AnswerImage] " & _
        " FROM   tblAnswer " & _
        " WHERE  {0} "

    ''' <summary>
    ''' Read by Save on the same connection right after its INSERT.
    ''' </summary>
    Private wpSelectMax As String = _
        " SELECT MAX(A.[idAnswer]) As [idAnswer] " & _
        " FROM   tblAnswer As A "

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Resets every field to its declared default; no database resource is released here, since
    ''' each method closes its own connection. A new clsQuestion replaces the reference, so a
    ''' Question object the caller still holds is left untouched. Load calls this when it fails.
    ''' </summary>
    Public Sub Dispose()
        wpId = 0
        wpQuestion = New clsQuestion
        wpAnswerText = ""
        wpCorrectAnswer = False
        wpOutOfUse = False
        wpIncludesVideo = False
        wpIncludesAudio = False
        wpIncludesImage = False
        wpPairUnion = 0
        wpSequence = 0
        wpMedia = ""
    End Sub

#End Region

#Region "Load"

    ''' <summary>
    ''' Requires Id to be set beforehand; Id itself is not read back from the row.
    ''' </summary>
    Public Sub Load()

        Dim lclQry As String = wpSelectQry
        lclQry = String.Format(lclQry, _
                                wpId.ToString)

        Dim Cnx As New OleDbConnection(clsGeneral.ConnectionString)
        Dim Cmd As New OleDbCommand(lclQry, Cnx)
        Dim Rdr As OleDbDataReader

        Try
            Cnx.Open()
            Cmd.CommandType = CommandType.Text
            Rdr = Cmd.ExecuteReader()

            With Rdr
                ' If no row matches, the fields keep their prior values; if several did, the last
                ' one read would win.
                While .Read
                    ' Only the question's Id is set, not its other data; each IIf substitutes 0,
                    ' empty text or False for a NULL column.
                    wpQuestion.Id = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                    wpAnswerText = IIf(IsDBNull(.Item("AnswerText")), "", .Item("AnswerText"))
                    wpCorrectAnswer = IIf(IsDBNull(.Item("CorrectAnswer")), False, .Item("CorrectAnswer"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    wpIncludesVideo = IIf(IsDBNull(.Item("IncludesVideo")), False, .Item("IncludesVideo"))
                    wpIncludesAudio = IIf(IsDBNull(.Item("IncludesAudio")), False, .Item("IncludesAudio"))
                    wpIncludesImage = IIf(IsDBNull(.Item("IncludesImage")), False, .Item("IncludesImage"))
                    wpPairUnion = IIf(IsDBNull(.Item("PairUnion")), 0, .Item("PairUnion"))
                    wpSequence = IIf(IsDBNull(.Item("Sequence")), 0, .Item("Sequence"))
                    wpMedia = IIf(IsDBNull(.Item("AnswerImage")), "", .Item("AnswerImage"))

                End While
                .Close()
            End With

            Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing
        Catch ex As Exception
            ' Clearing the fields means a failed Load leaves a blank object with Id 0, so a caller
            ' must set Id again before retrying.
            Dispose()
            Rdr = Nothing
            Cmd.Dispose()
            ' Checked because the error may come from Open itself, leaving the connection closed.
            If Cnx.State = ConnectionState.Open Then Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing
            ' The wrapped message is prefixed with the runtime type name and method, and the
            ' original exception is kept as InnerException.
            Throw New Exception(Me.GetType().ToString() & ".Load: " & ex.Message, ex)
        End Try

    End Sub

#End Region

#Region "LoadBy"

    ''' <summary>
    ''' Looks the answer up by its exact stored text, with single quotes doubled for the SQL
    ''' literal and "+" encoded as Save stores it. Unlike Load, this also sets Id. If nothing
    ''' matches, all fields, Id included, stay as they were.
    ''' </summary>
    Public Sub LoadBy(ByVal prmAnswerText As String)

        Dim Cnx As OleDbConnection = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim Rdr As OleDbDataReader = Nothing

        ' Starting from an always-true condition lets each filter be appended with AND.
        Dim lclWhere As String = " 1 = 1 "
        Dim lclQry As String = ""

        Try
            ' Worked example: O'Neil+1 becomes O''Neil&plus;1, and the SQL literal then matches
            ' the O'Neil&plus;1 that Save stored for the same text.
            prmAnswerText = prmAnswerText.Replace("'", "''").Replace("+", "&plus;")
            ' No OutOfUse filter is applied, so a retired answer can be returned, and identical
            ' text under different questions can match several rows.
            lclWhere &= " AND AnswerText = '" & prmAnswerText & "'"

            lclQry = wpSelectBy
            lclQry = String.Format(lclQry, lclWhere)

            Cnx = New OleDbConnection(clsGeneral.ConnectionString)
            Cmd = New OleDbCommand(lclQry, Cnx)
            Cmd.CommandType = CommandType.Text

            Cnx.Open()
            Rdr = Cmd.ExecuteReader
            With Rdr
                ' With several matches the last row read wins, and the query sets no order.
                While .Read
                    wpId = IIf(IsDBNull(.Item("idAnswer")), 0, .Item("idAnswer"))
                    wpQuestion.Id = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                    wpAnswerText = IIf(IsDBNull(.Item("AnswerText")), "", .Item("AnswerText"))
                    wpCorrectAnswer = IIf(IsDBNull(.Item("CorrectAnswer")), False, .Item("CorrectAnswer"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    wpIncludesVideo = IIf(IsDBNull(.Item("IncludesVideo")), False, .Item("IncludesVideo"))
                    wpIncludesAudio = IIf(IsDBNull(.Item("IncludesAudio")), False, .Item("IncludesAudio"))
                    wpIncludesImage = IIf(IsDBNull(.Item("IncludesImage")), False, .Item("IncludesImage"))
                    wpPairUnion = IIf(IsDBNull(.Item("PairUnion")), 0, .Item("PairUnion"))
                    wpSequence = IIf(IsDBNull(.Item("Sequence")), 0, .Item("Sequence"))
                    wpMedia = IIf(IsDBNull(.Item("AnswerImage")), "", .Item("AnswerImage"))

                End While
            End With

            Rdr.Close()
            Rdr = Nothing
            Cmd.Dispose()
            Cmd = Nothing
            If Cnx.State = ConnectionState.Open Then Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing
        Catch ex As Exception
            ' Unlike Load, the fields are not reset here, so values copied before the failure
            ' remain.
            If Not Rdr Is Nothing Then Rdr.Close()
            Rdr = Nothing
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Cmd = Nothing
            If Cnx IsNot Nothing AndAlso Cnx.State = ConnectionState.Open Then Cnx.Close()
            If Cnx IsNot Nothing Then Cnx.Dispose()
            Cnx = Nothing

            Throw New Exception(Me.GetType().ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as the single-argument overload but also restricted to one question, so
    ''' identical text belonging to other questions no longer matches.
    ''' </summary>
    Public Sub LoadBy(ByVal prmAnswerText As String, _
                      ByVal prmidQuestion As UInt32)

        Dim Cnx As OleDbConnection = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim Rdr As OleDbDataReader = Nothing

        Dim lclWhere As String = " 1 = 1 "
        Dim lclQry As String = ""

        Try
            prmAnswerText = prmAnswerText.Replace("'", "''").Replace("+", "&plus;")
            ' prmidQuestion is a UInt32 and goes into the SQL unquoted.
            lclWhere &= " AND AnswerText = '" & prmAnswerText & "' AND idQuestion = " & prmidQuestion

            lclQry = wpSelectBy
            lclQry = String.Format(lclQry, lclWhere)

            Cnx = New OleDbConnection(clsGeneral.ConnectionString)
            Cmd = New OleDbCommand(lclQry, Cnx)
            Cmd.CommandType = CommandType.Text

            Cnx.Open()
            Rdr = Cmd.ExecuteReader
            With Rdr
                While .Read
                    wpId = IIf(IsDBNull(.Item("idAnswer")), 0, .Item("idAnswer"))
                    wpQuestion.Id = IIf(IsDBNull(.Item("idQuestion")), 0, .Item("idQuestion"))
                    wpAnswerText = IIf(IsDBNull(.Item("AnswerText")), "", .Item("AnswerText"))
                    wpCorrectAnswer = IIf(IsDBNull(.Item("CorrectAnswer")), False, .Item("CorrectAnswer"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    wpIncludesVideo = IIf(IsDBNull(.Item("IncludesVideo")), False, .Item("IncludesVideo"))
                    wpIncludesAudio = IIf(IsDBNull(.Item("IncludesAudio")), False, .Item("IncludesAudio"))
                    wpIncludesImage = IIf(IsDBNull(.Item("IncludesImage")), False, .Item("IncludesImage"))
                    wpPairUnion = IIf(IsDBNull(.Item("PairUnion")), 0, .Item("PairUnion"))
                    wpSequence = IIf(IsDBNull(.Item("Sequence")), 0, .Item("Sequence"))
                    wpMedia = IIf(IsDBNull(.Item("AnswerImage")), "", .Item("AnswerImage"))

                End While
            End With

            Rdr.Close()
            Rdr = Nothing
            Cmd.Dispose()
            Cmd = Nothing
            If Cnx.State = ConnectionState.Open Then Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing
        Catch ex As Exception
            If Not Rdr Is Nothing Then Rdr.Close()
            Rdr = Nothing
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Cmd = Nothing
            If Cnx IsNot Nothing AndAlso Cnx.State = ConnectionState.Open Then Cnx.Close()
            If Cnx IsNot Nothing Then Cnx.Dispose()
            Cnx = Nothing
            Throw New Exception(Me.GetType().ToString & ".LoadBy: " & ex.Message, ex)

        End Try
    End Sub
#End Region

#Region "Save"

    ''' <summary>
    ''' Inserts the current field values as a new row and returns the largest idAnswer in the table
    ''' afterwards; Id is not updated, so the caller must assign the returned value before Update or
    ''' Delete can target this row.
    ''' </summary>
    Public Function Save() As UInt32

        Dim Rdr As OleDbDataReader = Nothing
        Dim lclidAnswer As UInt32 = 0

        Dim lclQry As String = wpInsertQry

        ' The getter may have put a plain + back into the field, so it is encoded again here: a
        ' field holding 2+2 or 2&plus;2 is written as 2&plus;2 either way, and quotes are doubled
        ' for the SQL literal.
        lclQry = String.Format(lclQry, _
                                wpQuestion.Id.ToString, _
                                wpAnswerText.Replace("'", "''").Replace("+", "&plus;"), _
                                wpCorrectAnswer, _
                                wpOutOfUse, _
                                wpIncludesVideo, _
                                wpIncludesAudio, _
                                wpIncludesImage, _
                                wpPairUnion.ToString, _
                                wpSequence.ToString, _
                                wpMedia.Replace("'", "''") _
                                )


        Dim Cnx As New OleDbConnection(clsGeneral.ConnectionString)
        Dim Cmd As New OleDbCommand(lclQry, Cnx)
        ' Debug.Print writes the SQL to debug output in debug builds only.
        Debug.Print(lclQry)

        Try
            Cnx.Open()
            Cmd.CommandType = CommandType.Text
            Cmd.ExecuteNonQuery()

            Cmd.Dispose()
            Cmd = Nothing

            lclQry = wpSelectMax
            Cmd = New OleDbCommand(lclQry, Cnx)
            Cmd.CommandType = CommandType.Text
            Rdr = Cmd.ExecuteReader()

            With Rdr
                ' MAX returns a single row, and after a successful insert the table is not empty,
                ' so the value is not NULL.
                While .Read
                    lclidAnswer = .Item("idAnswer")
                End While
            End With

            Rdr.Close()
            Rdr = Nothing
            Cmd.Dispose()
            Cmd = Nothing

            If Cnx.State = ConnectionState.Open Then Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing

            Return lclidAnswer

        Catch ex As Exception
            ' Rdr is checked because the failure may happen before the reader exists.
            If Not Rdr Is Nothing Then Rdr.Close()
            Rdr = Nothing
            Cmd.Dispose()
            Cmd = Nothing
            If Cnx.State = ConnectionState.Open Then Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing

            Throw New Exception(Me.GetType().ToString() & ".Save: " & ex.Message, ex)

        End Try
    End Function
#End Region

#Region "Update"

    ''' <summary>
    ''' Overwrites every column of the row whose idAnswer equals Id; if no row has that key nothing
    ''' changes and no error is raised, since the affected-row count is not checked.
    ''' </summary>
    Public Sub Update()

        Dim lclQry As String = wpUpdateQry

        ' AnswerText and Media get the same encoding as in Save, so both write paths store
        ' identical text.
        lclQry = String.Format(lclQry, _
                            wpQuestion.Id.ToString, _
                            wpAnswerText.Replace("'", "''").Replace("+", "&plus;"), _
                            wpCorrectAnswer, _
                            wpOutOfUse, _
                            wpIncludesVideo, _
                            wpIncludesAudio, _
                            wpIncludesImage, _
                            wpPairUnion.ToString, _
                            wpSequence.ToString, _
                            wpMedia.Replace("'", "''"), _
                            wpId.ToString)

        Dim Cnx As New OleDbConnection(clsGeneral.ConnectionString)
        Dim Cmd As New OleDbCommand(lclQry, Cnx)

        Try
            Cnx.Open()
            Cmd.CommandType = CommandType.Text
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing
        Catch ex As Exception
            Cmd.Dispose()
            If Cnx.State = ConnectionState.Open Then Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing

            Throw New Exception(Me.GetType().ToString() & ".Update: " & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region "Delete"

    ''' <summary>
    ''' Marks the row whose idAnswer equals Id as out of use; the in-memory OutOfUse is not changed
    ''' and keeps its earlier value until the object is reloaded.
    ''' </summary>
    Public Sub Delete()

        Dim lclQry As String = wpDeleteQry

        lclQry = String.Format(lclQry, wpId.ToString)

        Dim Cnx As New OleDbConnection(clsGeneral.ConnectionString)
        Dim Cmd As New OleDbCommand(lclQry, Cnx)

        Try
            Cnx.Open()
            Cmd.CommandType = CommandType.Text
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing

        Catch ex As Exception
            Cmd.Dispose()
            If Cnx.State = ConnectionState.Open Then Cnx.Close()
            Cnx.Dispose()
            Cnx = Nothing

            Throw New Exception(Me.GetType().ToString() & ".Delete: " & ex.Message, ex)
        End Try

    End Sub
#End Region

End Class
