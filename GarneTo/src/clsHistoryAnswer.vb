' Maps one row of tblHistoryAnswer onto an object whose thirteen properties mirror its columns.
' The row is identified by the combination of idExam, idAnswer and idQuestion. Callers set those
' three key properties and then call Load, UpDate or Delete, or fill every property and call Save
' to insert a new row. Each of these methods opens its own OleDb connection from
' clsGeneral.ConnectionString, builds its statement by formatting one of the SQL templates, and
' closes the connection before returning or rethrowing. Zero, False and empty string act as
' neutral values: the constructor starts with them, Load turns database Nulls into them, and Save
' and UpDate write them back as Null.
Imports System
Imports System.Data.OleDb


Public Class clsHistoryAnswer

    Private wpidExam As UInt32
    Private wpidAnswer As UInt32
    Private wpidQuestion As UInt32
    Private wpAnswerText As String
    Private wpCorrectAnswer As Boolean
    Private wpIncludesVideo As Boolean
    Private wpIncludesAudio As Boolean
    Private wpIncludesImage As Boolean
    Private wpAnswerImage As String
    Private wpAnswerVideo As String
    Private wpAnswerAudio As String
    Private wpPairUnion As Int16
    Private wpSequence As Int16

    ''' <summary>
    ''' String.Format writes the three numeric key fields straight into {0}, {1} and {2}, so only
    ''' these values select the row.
    ''' </summary>
    Private wpSqlAccessSelect As String = " SELECT [idExam],[idAnswer],[idQuestion]," & _
                                          "[AnswerText],[CorrectAnswer],[IncludesVideo]," & _
                                          "[IncludesAudio],[IncludesImage],[AnswerImage]," & _
                                          "[AnswerVideo],[AnswerAudio],[PairUnion]," & _
                                          "[Sequence] " & _
                                          "FROM tblHistoryAnswer WHERE [idExam] = {0} AND [idAnswer] = {1} AND [idQuestion] = {2}"

    ''' <summary>
    ''' The thirteen slots follow the column list in order. Save fills each slot with Null, a
    ''' literal number, TRUE, or a ? placeholder for a non-empty string, so string values travel as
    ''' OleDb parameters rather than as SQL text.
    ''' </summary>
    Private wpSqlAccessInsert As String = " INSERT INTO tblHistoryAnswer " & _
                                          "([idExam],[idAnswer],[idQuestion]," & _
                                          "[AnswerText],[CorrectAnswer],[IncludesVideo]," & _
                                          "[IncludesAudio],[IncludesImage],[AnswerImage]," & _
                                          "[AnswerVideo],[AnswerAudio],[PairUnion]," & _
                                          "[Sequence]) " & _
                                          "VALUES ({0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11},{12})"

    ''' <summary>
    ''' The four string columns take slots {0}, {5}, {6} and {7}, the same order in which UpDate
    ''' adds its parameters. The keys come last, in {10} to {12}, and appear only in the WHERE
    ''' clause.
    ''' </summary>
    Private wpSqlAccessUpdate As String = " UPDATE tblHistoryAnswer " & _
                                          "SET [AnswerText] = {0}, [CorrectAnswer] = {1}, [IncludesVideo] = {2}, [IncludesAudio] = {3}, " & _
                                          "[IncludesImage] = {4}, [AnswerImage] = {5}, [AnswerVideo] = {6}, [AnswerAudio] = {7}, " & _
                                          "[PairUnion] = {8}, [Sequence] = {9} " & _
                                          "WHERE [idExam] = {10} AND [idAnswer] = {11} AND [idQuestion] = {12}"

    Private wpSqlAccessDelete As String = " DELETE FROM tblHistoryAnswer WHERE [idExam] = {0} AND [idAnswer] = {1} AND [idQuestion] = {2}"

    ''' <summary>
    ''' Each field starts at the same neutral value that Load substitutes for a database Null, so a
    ''' fresh object and one loaded from an all-Null row read the same.
    ''' </summary>
    Public Sub New()
        wpidExam = 0
        wpidAnswer = 0
        wpidQuestion = 0
        wpAnswerText = ""
        wpCorrectAnswer = False
        wpIncludesVideo = False
        wpIncludesAudio = False
        wpIncludesImage = False
        wpAnswerImage = ""
        wpAnswerVideo = ""
        wpAnswerAudio = ""
        wpPairUnion = 0
        wpSequence = 0
    End Sub

    Public Property idExam() As UInt32
        Get
            Return (wpidExam)
        End Get
        Set(ByVal Value As UInt32)
            wpidExam = Value
        End Set
    End Property

    Public Property idAnswer() As UInt32
        Get
            Return (wpidAnswer)
        End Get
        Set(ByVal Value As UInt32)
            wpidAnswer = Value
        End Set
    End Property

    Public Property idQuestion() As UInt32
        Get
            Return (wpidQuestion)
        End Get
        Set(ByVal Value As UInt32)
            wpidQuestion = Value
        End Set
    End Property

    ''' <summary>
    ''' Only this property translates its value. Load fills wpAnswerText straight from the column,
    ''' so text stored with "&amp;plus;" is decoded on the first read through this getter.
    ''' </summary>
    Public Property AnswerText() As String
        Get
            ' The decoded text is also written back into the field, so after any read the field
            ' holds "+" rather than "&plus;".
            wpAnswerText = wpAnswerText.Replace("&plus;", "+") 'Al recuperar de la base de datos
            Return (wpAnswerText)
        End Get
        Set(ByVal Value As String)
            ' Encodes on the way in, so "a+b" is kept as "a&plus;b" until read. A Nothing value
            ' makes Replace throw.
            Value = Value.Replace("+", "&plus;") 'Antes de grabar en la base de datos
            wpAnswerText = Value
        End Set
    End Property

    Public Property CorrectAnswer() As Boolean
        Get
            Return (wpCorrectAnswer)
        End Get
        Set(ByVal Value As Boolean)
            wpCorrectAnswer = Value
        End Set
    End Property

    Public Property IncludesVideo() As Boolean
        Get
            Return (wpIncludesVideo)
        End Get
        Set(ByVal Value As Boolean)
            wpIncludesVideo = Value
        End Set
    End Property

    Public Property IncludesAudio() As Boolean
        Get
            Return (wpIncludesAudio)
        End Get
        Set(ByVal Value As Boolean)
            wpIncludesAudio = Value
        End Set
    End Property

    Public Property IncludesImage() As Boolean
        Get
            Return (wpIncludesImage)
        End Get
        Set(ByVal Value As Boolean)
            wpIncludesImage = Value
        End Set
    End Property

    Public Property AnswerImage() As String
        Get
            Return (wpAnswerImage)
        End Get
        Set(ByVal Value As String)
            wpAnswerImage = Value
        End Set
    End Property

    Public Property AnswerVideo() As String
        Get
            Return (wpAnswerVideo)
        End Get
        Set(ByVal Value As String)
            wpAnswerVideo = Value
        End Set
    End Property

    Public Property AnswerAudio() As String
        Get
            Return (wpAnswerAudio)
        End Get
        Set(ByVal Value As String)
            wpAnswerAudio = Value
        End Set
    End Property

    Public Property PairUnion() As Int16
        Get
            Return (wpPairUnion)
        End Get
        Set(ByVal Value As Int16)
            wpPairUnion = Value
        End Set
    End Property

    Public Property Sequence() As Int16
        Get
            Return (wpSequence)
        End Get
        Set(ByVal Value As Int16)
            wpSequence = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads the row whose keys match the current idExam, idAnswer and idQuestion into the fields.
    ''' If no row matches, the loop body never runs and every field keeps its prior value, so a miss
    ''' is not signalled; if several rows match, the last one read wins.
    ''' </summary>
    Public Sub Load()
        Dim objConn As OleDbConnection = Nothing
        Dim objCmd As OleDbCommand = Nothing
        Dim drData As OleDbDataReader = Nothing
        Dim drResult As OleDbDataReader

        Try
            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objConn.Open()
            objCmd = New OleDbCommand(String.Format(wpSqlAccessSelect, wpidExam, wpidAnswer, wpidQuestion), objConn)
            drData = objCmd.ExecuteReader()
            drResult = drData
            While drResult.Read()
                If drResult.HasRows Then
                    ' IIf evaluates both branches and returns Object; the assignment then converts
                    ' it to the field's type. A Null column therefore becomes 0, "" or False, and
                    ' any other value is converted from the column's value.
                    wpidExam = IIf(IsDBNull(drResult("idExam")), 0, drResult("idExam"))
                    wpidAnswer = IIf(IsDBNull(drResult("idAnswer")), 0, drResult("idAnswer"))
                    wpidQuestion = IIf(IsDBNull(drResult("idQuestion")), 0, drResult("idQuestion"))
                    ' Assigned to the field directly, bypassing the AnswerText setter, so no "+"
                    ' encoding is applied to loaded text.
                    wpAnswerText = IIf(IsDBNull(drResult("AnswerText")), "", drResult("AnswerText"))
                    wpCorrectAnswer = IIf(IsDBNull(drResult("CorrectAnswer")), False, drResult("CorrectAnswer"))
                    wpIncludesVideo = IIf(IsDBNull(drResult("IncludesVideo")), False, drResult("IncludesVideo"))
                    wpIncludesAudio = IIf(IsDBNull(drResult("IncludesAudio")), False, drResult("IncludesAudio"))
                    wpIncludesImage = IIf(IsDBNull(drResult("IncludesImage")), False, drResult("IncludesImage"))
                    wpAnswerImage = IIf(IsDBNull(drResult("AnswerImage")), "", drResult("AnswerImage"))
                    wpAnswerVideo = IIf(IsDBNull(drResult("AnswerVideo")), "", drResult("AnswerVideo"))
                    wpAnswerAudio = IIf(IsDBNull(drResult("AnswerAudio")), "", drResult("AnswerAudio"))
                    wpPairUnion = IIf(IsDBNull(drResult("PairUnion")), 0, drResult("PairUnion"))
                    wpSequence = IIf(IsDBNull(drResult("Sequence")), 0, drResult("Sequence"))
                End If
            End While
            ' The reader is closed before the command and connection are released, because a
            ' connection with an open reader is still busy.
            drResult = Nothing
            drData.Close()
            drData = Nothing
            objCmd.Dispose()
            objCmd = Nothing
            objConn.Close()
            objConn.Dispose()
            objConn = Nothing

        Catch ex As System.Exception
            drData = Nothing
            objCmd = Nothing
            ' Only a connection that reached the Open state is closed. The rethrown exception is
            ' prefixed with the class and method name and keeps the original as InnerException.
            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then
                objConn.Close()
                objConn.Dispose()
            End If
            objConn = Nothing
            Throw New System.Exception(Me.GetType().ToString + ".Load: " + ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Inserts the current field values as a new row. The keys are written as well, so they must be
    ''' set beforehand; a key left at 0 is written as Null.
    ''' </summary>
    Public Sub Save()
        Dim objConn As OleDbConnection = Nothing
        Dim objCmd As OleDbCommand = Nothing

        Try
            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objConn.Open()
            ' Example: with AnswerText "Q1", AnswerImage "", AnswerVideo "clip" and AnswerAudio
            ' "", the VALUES list gets ? at {3}, Null at {8}, ? at {9} and Null at {10}. True
            ' flags become TRUE and False flags become Null, and a PairUnion or Sequence of 0
            ' becomes Null.
            objCmd = New OleDbCommand(String.Format( _
                                      wpSqlAccessInsert, _
                                      IIf(wpidExam = 0, "Null", wpidExam), _
                                      IIf(wpidAnswer = 0, "Null", wpidAnswer), _
                                      IIf(wpidQuestion = 0, "Null", wpidQuestion), _
                                      IIf(wpAnswerText = "", "Null", "?"), _
                                      IIf(wpCorrectAnswer = False, "Null", IIf(wpCorrectAnswer = True, "TRUE", "FALSE")), _
                                      IIf(wpIncludesVideo = False, "Null", IIf(wpIncludesVideo = True, "TRUE", "FALSE")), _
                                      IIf(wpIncludesAudio = False, "Null", IIf(wpIncludesAudio = True, "TRUE", "FALSE")), _
                                      IIf(wpIncludesImage = False, "Null", IIf(wpIncludesImage = True, "TRUE", "FALSE")), _
                                      IIf(wpAnswerImage = "", "Null", "?"), _
                                      IIf(wpAnswerVideo = "", "Null", "?"), _
                                      IIf(wpAnswerAudio = "", "Null", "?"), _
                                      IIf(wpPairUnion = 0, "Null", wpPairUnion), _
                                      IIf(wpSequence = 0, "Null", wpSequence)), objConn)
            ' OleDb binds ? placeholders by position, not by name, so these four calls must keep
            ' the order of the string slots in the template. Each call runs under the same
            ' non-empty test that produced its ?, which keeps the parameter count equal to the
            ' placeholder count; the example above adds "Q1" then "clip". wpAnswerText is sent as
            ' the field holds it, not through the getter.
            If wpAnswerText <> "" Then objCmd.Parameters.AddWithValue("@AnswerText", wpAnswerText)
            If wpAnswerImage <> "" Then objCmd.Parameters.AddWithValue("@AnswerImage", wpAnswerImage)
            If wpAnswerVideo <> "" Then objCmd.Parameters.AddWithValue("@AnswerVideo", wpAnswerVideo)
            If wpAnswerAudio <> "" Then objCmd.Parameters.AddWithValue("@AnswerAudio", wpAnswerAudio)
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            objCmd = Nothing
            objConn.Close()
            objConn.Dispose()
            objConn = Nothing

        Catch ex As System.Exception
            objCmd = Nothing
            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then
                objConn.Close()
                objConn.Dispose()
            End If
            objConn = Nothing
            Throw New System.Exception(Me.GetType().ToString + ".Save: " + ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Overwrites the non-key columns of the row that matches the three key fields. It uses the
    ''' same neutral-to-Null mapping as Save, so clearing a string, setting a flag to False or a
    ''' number to 0 stores Null, which Load reads back as that same neutral value.
    ''' </summary>
    Public Sub UpDate()
        Dim objConn As OleDbConnection = Nothing
        Dim objCmd As OleDbCommand = Nothing

        Try
            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objConn.Open()
            ' Unlike in Save, the keys here are formatted as plain numbers with no Null
            ' substitution, so a key of 0 compares against 0 and does not match a row whose key
            ' column is Null.
            objCmd = New OleDbCommand(String.Format( _
                                      wpSqlAccessUpdate, _
                                      IIf(wpAnswerText = "", "Null", "?"), _
                                      IIf(wpCorrectAnswer = False, "Null", IIf(wpCorrectAnswer = True, "TRUE", "FALSE")), _
                                      IIf(wpIncludesVideo = False, "Null", IIf(wpIncludesVideo = True, "TRUE", "FALSE")), _
                                      IIf(wpIncludesAudio = False, "Null", IIf(wpIncludesAudio = True, "TRUE", "FALSE")), _
                                      IIf(wpIncludesImage = False, "Null", IIf(wpIncludesImage = True, "TRUE", "FALSE")), _
                                      IIf(wpAnswerImage = "", "Null", "?"), _
                                      IIf(wpAnswerVideo = "", "Null", "?"), _
                                      IIf(wpAnswerAudio = "", "Null", "?"), _
                                      IIf(wpPairUnion = 0, "Null", wpPairUnion), _
                                      IIf(wpSequence = 0, "Null", wpSequence), _
                                      wpidExam, _
                                      wpidAnswer, _
                                      wpidQuestion), objConn)
            ' These are added in SET order {0}, {5}, {6}, {7}. Every ? comes before the WHERE
            ' clause, so the literal keys cause no positional shift.
            If wpAnswerText <> "" Then objCmd.Parameters.AddWithValue("@AnswerText", wpAnswerText)
            If wpAnswerImage <> "" Then objCmd.Parameters.AddWithValue("@AnswerImage", wpAnswerImage)
            If wpAnswerVideo <> "" Then objCmd.Parameters.AddWithValue("@AnswerVideo", wpAnswerVideo)
            If wpAnswerAudio <> "" Then objCmd.Parameters.AddWithValue("@AnswerAudio", wpAnswerAudio)
            ' The affected-row count is not checked, so an update that matches no row finishes
            ' without error.
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            objCmd = Nothing
            objConn.Close()
            objConn.Dispose()
            objConn = Nothing

        Catch ex As System.Exception
            objCmd = Nothing
            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then
                objConn.Close()
                objConn.Dispose()
            End If
            objConn = Nothing
            Throw New System.Exception(Me.GetType().ToString + ".UpDate: " + ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Deletes the row that matches the three key fields. As in UpDate, the raw key values go into
    ''' the WHERE clause, so all three must be set before the call.
    ''' </summary>
    Public Sub Delete()
        Dim objConn As OleDbConnection = Nothing
        Dim objCmd As OleDbCommand = Nothing

        Try
            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objConn.Open()
            objCmd = New OleDbCommand(String.Format(wpSqlAccessDelete, _
                                                    wpidExam, _
                                                    wpidAnswer, _
                                                    wpidQuestion), objConn)
            ' A statement that matches no row removes nothing and raises no error; the returned
            ' count is ignored.
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            objCmd = Nothing
            objConn.Close()
            objConn.Dispose()
            objConn = Nothing

        Catch ex As System.Exception
            objCmd = Nothing
            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then
                objConn.Close()
                objConn.Dispose()
            End If
            objConn = Nothing
            ' Uses the same wrapping as the other methods, so callers can tell from the message
            ' prefix which operation failed.
            Throw New System.Exception(Me.GetType().ToString + ".Delete: " + ex.Message, ex)
        End Try
    End Sub

End Class
