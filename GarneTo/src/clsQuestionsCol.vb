''' <summary>
''' Holds clsQuestion objects in a type-checked CollectionBase list and fills that list from
''' question table rows through OleDb queries built from string templates. Each load method picks a
''' template and fills its placeholders, either with ids normalised by ToIdList or with text whose
''' quotes are doubled. It then opens a connection from clsGeneral.ConnectionString, reads each row
''' into a new clsQuestion with DBNull mapped to 0, "" or False, and appends the item through Add,
''' so the CollectionBase hooks check every item. No load method clears the list, so several loads
''' in a row accumulate their rows. Load_ForIdsQuestions and Load_ForIdsQuestionsWrittenExam take
''' their id list from IdsIdsQuestions, so that property must be assigned before either is called.
''' </summary>
Public Class clsQuestionsCol
    Inherits CollectionBase

#Region "Declarations"

    'set this variable with the ids of questions to filtrate with
    'this is a list of question ids separated with comma
    'but without parenthesis
    Private wpIdsQuestions As String = ""

    ''' <summary>
    ''' Template with no placeholder, used by Load. It returns every column Load reads and excludes
    ''' rows whose OutOfUse flag is set. It does not select Media, so Load leaves
    ''' QuestionMediaFileName at its default.
    ''' </summary>
    Private wpSelectQry As String = " SELECT   Q.[idQuestion]  ,          [idReference]  ,          [idTheme]  ,          [idSubtheme]  ,          " & _
                                    "[QuestionText]  ,          [QuestionDetailText]  ,          [QuestionExplanation]  ,          " & _
                                    "[QuestionFormatType]  ,          [IncludesVideo]  ,          [IncludesAudio]  ,          " & _
                                    "[IncludesImage]  ,          [Origin]  ,          [ComplexityLevel]  ,          [ObligatedInclusion]  ,          " & _
                                    "[OutOfUse]  ,          [QuestionTime]  FROM        tblQuestion Q WHERE      [OutOfUse] = FALSE "

    ''' <summary>
    ''' {0} receives the comma-separated subtheme ids from ToIdList, and the template supplies the
    ''' surrounding parentheses. The inner join through tblSubtheme plus the NOT IN subquery on
    ''' tblReading_Question keeps only active questions that belong to no reading. The text ends
    ''' inside the WHERE clause with no ORDER BY, because LoadFilter appends further conditions and
    ''' then its own ORDER BY.
    ''' </summary>
    Private wpSelectQryFilterSubtheme As String = " SELECT    Q.[idQuestion]  ,           " & _
                                                  "[QuestionText]  ,           " & _
                                                  "[QuestionDetailText]  ,           " & _
                                                  "[QuestionFormatType]  ,           " & _
                                                  "[ComplexityLevel]  ,         " & _
                                                  "Q.[idTheme]  ,         " & _
                                                  "Q.[idSubtheme]  ,         " & _
                                                  "Q.[idReference]  ,           " & _
                                                  "[QuestionTime]  " & _
                                                  "FROM       ( tblSubtheme S " & _
                                                  " INNER JOIN   tblQuestion Q " & _
                                                  " ON           S.[idSubtheme] = Q.[idSubtheme] )  " & _
                                                  "WHERE       (S.[idSubtheme] IN ({0}))  " & _
                                                  "AND          Q.[OutOfUse] = FALSE " & _
                                                  " AND          Q.[idQuestion] NOT IN (SELECT RQ.[idQuestion] FROM tblReading_Question As RQ) "

    ''' <summary>
    ''' Same shape as the subtheme template, but joined through tblTheme and filtered on theme ids.
    ''' {0} again takes the id list without parentheses.
    ''' </summary>
    Private wpSelectQryFilterTheme As String = " SELECT       Q.[idQuestion]  ,              " & _
                                               "[QuestionText]  ,              " & _
                                               "[QuestionDetailText]  ,              " & _
                                               "[QuestionFormatType]  ,              " & _
                                               "[ComplexityLevel]  ,            " & _
                                               "Q.[idTheme]  ,            " & _
                                               "Q.[idSubtheme]  ,            " & _
                                               "Q.[idReference]  ,              " & _
                                               "[QuestionTime]  FROM         " & _
                                               "( tblTheme T  INNER JOIN     tblQuestion Q  " & _
                                               "ON           T.[idTheme] = Q.[idTheme] )  " & _
                                               "WHERE       (T.[idTheme] IN ({0}))  " & _
                                               "AND          Q.[OutOfUse] = FALSE " & _
                                               " AND          Q.[idQuestion] NOT IN (SELECT RQ.[idQuestion] FROM tblReading_Question As RQ) "

    ''' <summary>
    ''' {0} is a single subject id, matched against the theme's idSubject, so a question is found
    ''' through its theme rather than through a column of its own. Like the other filter templates,
    ''' it ends inside the WHERE clause so callers can append AND conditions and an ORDER BY.
    ''' </summary>
    Private wpSelectQryFilterSubject As String = " SELECT       Q.[idQuestion]  ,              " & _
                                                 "[QuestionText]  ,              " & _
                                                 "[QuestionDetailText]  ,              " & _
                                                 "[QuestionFormatType]  ,              " & _
                                                 "[ComplexityLevel]  ,            " & _
                                                 "Q.[idTheme]  ,            " & _
                                                 "Q.[idSubtheme]  ,            " & _
                                                 "Q.[idReference]  ,              " & _
                                                 "[QuestionTime]  FROM         " & _
                                                 "( tblTheme T  INNER JOIN     tblQuestion Q  " & _
                                                 "ON           T.[idTheme] = Q.[idTheme] )  " & _
                                                 "WHERE        T.[idSubject] = {0} and Q.[OutOfUse] = FALSE and Q.[idQuestion] NOT IN (SELECT RQ.[idQuestion] FROM tblReading_Question As RQ)"

    ''' <summary>
    ''' Used by Load_ForIdsQuestions, with {0} taking a bare comma-separated id list. It selects
    ''' only the six columns that method reads, so the other clsQuestion properties keep their
    ''' defaults.
    ''' </summary>
    Private wpSelectQryListsID As String = " SELECT       Q.[idQuestion]  ,              [QuestionText]  ,              [QuestionFormatType]  ,              " & _
                                           "[ObligatedInclusion]  ,              [ComplexityLevel]  ,              [QuestionTime]  " & _
                                           "FROM            tblQuestion Q  " & _
                                           "WHERE         ([OutOfUse] = 0)  " & _
                                           "AND         (Q.[IdQuestion] In ( {0} ) ) "

    ''' <summary>
    ''' {0} is one exam id. Rows come through tblExam_Question, and DISTINCT collapses rows that
    ''' repeat the same question within that exam. No OutOfUse condition is applied, so retired
    ''' questions assigned to the exam are still returned.
    ''' </summary>
    Private wpSelectQuestionsbyExam As String = " SELECT DISTINCT  Q.[idQuestion]  ,                Q.[idReference]  ,                Q.[idTheme]  ,                " & _
                                                "Q.[idSubtheme]  ,                Q.[QuestionText]  ,                Q.[QuestionDetailText]  ,                " & _
                                                "Q.[QuestionExplanation]  ,                Q.[QuestionFormatType]  ,                Q.[IncludesVideo]  ,                " & _
                                                "Q.[IncludesAudio]  ,                Q.[IncludesImage]  ,                Q.[Media]  ,                Q.[Origin]  ,                " & _
                                                "Q.[ComplexityLevel]  ,                Q.[ObligatedInclusion]  ,                Q.[OutOfUse]  ,                Q.[QuestionTime]  " & _
                                                "FROM           ( tblQuestion As Q  INNER JOIN       tblExam_Question As EQ  ON               " & _
                                                "EQ.[idQuestion] = Q.[idQuestion] )  WHERE            EQ.[idExam] = {0} "

    ''' <summary>
    ''' {0} takes an entire WHERE condition rather than a single value, so whoever fills it must
    ''' supply complete SQL for that clause.
    ''' </summary>
    Private wpSelectByQuestionList As String = " SELECT [idQuestion]  ,      [idReference]  ,      " & _
                                               "[idTheme]  ,      [idSubtheme]  ,      [QuestionText]  ,      [QuestionDetailText]  ,      " & _
                                               "[QuestionExplanation]  ,      [QuestionFormatType]  ,      [IncludesVideo]  ,      " & _
                                               "[IncludesAudio]  ,      [IncludesImage]  ,      [Media]  ,      [Origin]  ,      " & _
                                               "[ComplexityLevel]  ,      [ObligatedInclusion]  ,      [OutOfUse]  ,      " & _
                                               "[QuestionTime]  FROM   tblQuestion  WHERE  {0} "

    ''' <summary>
    ''' Both {0} and {1} must already include their parentheses, because the template writes In {0}
    ''' without them. A row qualifies if its id is in the first list, or if tblReading_Question
    ''' links it to a reading whose id is in the second list. OutOfUse is not checked.
    ''' </summary>
    Private wpSelectByQuestionList2 As String = " SELECT                [idQuestion]  ,                        [idReference]  ,                        " & _
                                                "[idTheme]  ,                        [idSubtheme]  ,                        [QuestionText]  ,                        " & _
                                                "[QuestionDetailText]  ,                        [QuestionExplanation]  ,                        " & _
                                                "[QuestionFormatType]  ,                        [IncludesVideo]  ,                        " & _
                                                "[IncludesAudio]  ,                        [IncludesImage]  ,                        [Media]  ,                        " & _
                                                "[Origin]  ,                        [ComplexityLevel]  ,                        " & _
                                                "[ObligatedInclusion]  ,                        [OutOfUse]  ,                        [QuestionTime]  " & _
                                                "FROM                  tblQuestion    WHERE                 [idQuestion] In {0}  OR                    " & _
                                                "[idQuestion] In  (SELECT DISTINCT RQ.[idQuestion] FROM tblReading_Question As RQ WHERE RQ.[idReading] IN {1} ) "

    ''' <summary>
    ''' Written-exam counterpart of the subtheme filter template. It has the same conditions, with
    ''' Media and IncludesImage added so LoadFilterForWrittenExam can check each row's image file.
    ''' </summary>
    Private wpSelectQryFilter2Subtheme As String = " SELECT    Q.[idQuestion]  ,           " & _
                                                  "[QuestionText]  ,           " & _
                                                  "[QuestionDetailText]  ,           " & _
                                                  "[QuestionFormatType]  ,           " & _
                                                  "[ComplexityLevel]  ,         " & _
                                                  "Q.[idTheme]  ,         " & _
                                                  "Q.[idSubtheme]  ,         " & _
                                                  "Q.[idReference]  ,         " & _
                                                  "Q.[Media]  ,         " & _
                                                  "Q.[IncludesImage]  ,           " & _
                                                  "[QuestionTime]  " & _
                                                  "FROM       ( tblSubtheme S " & _
                                                  " INNER JOIN   tblQuestion Q " & _
                                                  " ON           S.[idSubtheme] = Q.[idSubtheme] )  " & _
                                                  "WHERE       (S.[idSubtheme] IN ({0}))  " & _
                                                  "AND          Q.[OutOfUse] = FALSE " & _
                                                  " AND          Q.[idQuestion] NOT IN (SELECT RQ.[idQuestion] FROM tblReading_Question As RQ) "

    ''' <summary>
    ''' Written-exam counterpart of the theme filter template, adding IncludesImage and Media to the
    ''' selected columns while keeping the same conditions.
    ''' </summary>
    Private wpSelectQryFilter2Theme As String = " SELECT       Q.[idQuestion]  ,              " & _
                                               "[QuestionText]  ,              " & _
                                               "[QuestionDetailText]  ,              " & _
                                               "[QuestionFormatType]  ,              " & _
                                               "[ComplexityLevel]  ,            " & _
                                               "Q.[idTheme]  ,            " & _
                                               "Q.[idSubtheme]  ,            " & _
                                               "Q.[idReference]  ,            " & _
                                               "Q.[IncludesImage]  ,            " & _
                                               "Q.[Media]  ,              " & _
                                               "[QuestionTime]  FROM         " & _
                                               "( tblTheme T  INNER JOIN     tblQuestion Q  " & _
                                               "ON           T.[idTheme] = Q.[idTheme] )  " & _
                                               "WHERE       (T.[idTheme] IN ({0}))  " & _
                                               "AND          Q.[OutOfUse] = FALSE " & _
                                               " AND          Q.[idQuestion] NOT IN (SELECT RQ.[idQuestion] FROM tblReading_Question As RQ) "

    ''' <summary>
    ''' Written-exam counterpart of the subject filter template, adding Media and IncludesImage. {0}
    ''' is still a single subject id.
    ''' </summary>
    Private wpSelectQryFilter2Subject As String = " SELECT       Q.[idQuestion]  ,              " & _
                                                 "[QuestionText]  ,              " & _
                                                 "[QuestionDetailText]  ,              " & _
                                                 "[QuestionFormatType]  ,              " & _
                                                 "[ComplexityLevel]  ,            " & _
                                                 "Q.[idTheme]  ,            " & _
                                                 "Q.[idSubtheme]  ,            " & _
                                                 "Q.[idReference]  ,            " & _
                                                 "Q.[Media]  ,            " & _
                                                 "Q.[IncludesImage]  ,              " & _
                                                 "[QuestionTime]  FROM         " & _
                                                 "( tblTheme T  INNER JOIN     tblQuestion Q  " & _
                                                 "ON           T.[idTheme] = Q.[idTheme] )  " & _
                                                 "WHERE        T.[idSubject] = {0} and Q.[OutOfUse] = FALSE and Q.[idQuestion] NOT IN (SELECT RQ.[idQuestion] FROM tblReading_Question As RQ)"

    ''' <summary>
    ''' Used by Load_ForIdsQuestionsWrittenExam. It has the same condition as the plain id-list
    ''' template, with Media added to the selected columns.
    ''' </summary>
    Private wpSelectQryListsID2 As String = " SELECT        Q.[idQuestion]  ,              " & _
                                           "Q.[QuestionText]  ,              " & _
                                           "Q.[QuestionFormatType]  ,              " & _
                                           "Q.[ObligatedInclusion]  ,              " & _
                                           "Q.[ComplexityLevel]  ,              " & _
                                           "Q.[QuestionTime]  ,              " & _
                                           "Q.[Media]  FROM             tblQuestion Q  " & _
                                           "WHERE          Q.[OutOfUse] = FALSE  " & _
                                           "AND            Q.[IdQuestion] In ( {0} )  "

    ''' <summary>
    ''' Shared by both LoadBy overloads and LoadBy2, which build the condition for {0} from " 1 = 1
    ''' " plus AND clauses. It applies no OutOfUse filter, so retired questions match too. It also
    ''' selects OutOfUse and Media so those methods can fill both.
    ''' </summary>
    Private wpSelectBy As String = " SELECT  [idQuestion]  ,       [idReference]  ,       " & _
                                   "[idTheme]  ,       [idSubtheme]  ,       [QuestionText]  ,       " & _
                                   "[QuestionDetailText]  ,       [QuestionExplanation]  ,       " & _
                                   "[QuestionFormatType]  ,       [IncludesVideo]  ,       " & _
                                   "[IncludesAudio]  ,       [IncludesImage]  ,       " & _
                                   "[Origin]  ,       [ComplexityLevel]  ,       " & _
                                   "[ObligatedInclusion]  ,       [OutOfUse]  ,       " & _
                                   "[QuestionTime]  ,       [Media]  " & _
                                   "FROM    tblQuestion  WHERE   {0} "

#End Region

#Region "Properties"

    ''' <summary>
    ''' Exposes wpIdsQuestions. Assign it before calling Load_ForIdsQuestions or
    ''' Load_ForIdsQuestionsWrittenExam, because those methods take their id list from here rather
    ''' than from a parameter.
    ''' </summary>
    Public Property IdsIdsQuestions() As String
        Get
            IdsIdsQuestions = wpIdsQuestions
        End Get

        Set(ByVal value As String)
            wpIdsQuestions = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer over the inner list. Reading casts the stored object back to clsQuestion,
    ''' and an index outside 0 to Count - 1 makes the underlying list throw. Setting goes through
    ''' OnValidate and OnSet, so a value of another type is rejected before it is stored.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsQuestion
        Get
            Return CType(List(index), clsQuestion)
        End Get

        Set(ByVal value As clsQuestion)
            List(index) = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Every load method appends through here, so each row passes the checks in OnValidate and
    ''' OnInsert. The returned value is the zero-based position of the new item. Duplicates are not
    ''' detected and are appended again.
    ''' </summary>
    Public Function Add(ByVal value As clsQuestion) As Integer
        Return List.Add(value)
        'List.Add returns an integer, ths function must return it.
    End Function

    ''' <summary>
    ''' Returns -1 when the item is absent. Matching uses the items' Equals, so whether a distinct
    ''' but equal clsQuestion is found depends on how that class compares.
    ''' </summary>
    Public Function indexof(ByVal value As clsQuestion) As Integer
        Return List.IndexOf(value)
    End Function


    ''' <summary>
    ''' CollectionBase runs OnValidate, looks the item up, and throws ArgumentException if it is not
    ''' in the list. Otherwise it calls OnRemove and removes only the first match.
    ''' </summary>
    Public Sub Remove(ByVal value As clsQuestion)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Uses the same Equals-based matching as indexof and never throws for an absent item.
    ''' </summary>
    Public Function Contains(ByVal Value As clsQuestion) As Boolean
        Return List.Contains(Value)
    End Function

    ''' <summary>
    ''' Runs after OnValidate on every insert. The comparison is on the exact runtime type, so an
    ''' instance of a class derived from clsQuestion is refused as well. The type name is resolved
    ''' in the calling assembly and mscorlib, so the check relies on clsQuestion living in this
    ''' assembly under the GarneTo namespace.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsQuestion") Then
            Throw New ArgumentException("Value must be of type clsQuestion.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Applies the same exact-type check on removal. CollectionBase calls it after the item has
    ''' been found and just before taking it out.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsQuestion") Then
            Throw New ArgumentException("Value must be of type clsQuestion.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Called from the indexer's setter after OnValidate. Only newValue is checked; oldValue is not
    ''' examined.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot Type.GetType("GarneTo.clsQuestion") Then
            Throw New ArgumentException("newValue must be of type clsQuestion.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this first on add, insert, remove and set, so it covers every path into
    ''' the list. A Nothing value fails on GetType with NullReferenceException before the
    ''' ArgumentException is built.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsQuestion") Then
            Throw New ArgumentException("value must be of type clsQuestion.")
        End If
    End Sub

    ''' <summary>
    ''' Loads every question that is not out of use, with all columns except Media, and appends the
    ''' rows to whatever the collection already holds.
    ''' </summary>
    Public Sub Load()
        'Initialize an instance of the connection
        'and initialize an instance of the command, passing
        'the select statement and the connection string
        Dim dbcon As OleDb.OleDbConnection
        ' The connection string is read from clsGeneral.ConnectionString each time a load runs.
        ' Each load therefore uses its own connection, not one kept by the collection.
        dbcon = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim dbcmd As OleDb.OleDbCommand
        dbcmd = _
            New OleDb.OleDbCommand(wpSelectQry, dbcon)

        dbcmd.CommandType = CommandType.Text

        Try

            ' Opening happens inside the Try, so a failure to connect also goes through the
            ' cleanup in the Catch.
            dbcon.Open()
            ' The reader is forward-only: each Read moves one row and returns False after the
            ' last, which ends the loop. An empty result leaves the collection unchanged.
            Dim dbReader As OleDb.OleDbDataReader =
              dbcmd.ExecuteReader()

            While dbReader.Read()

                Dim wlObjItem = New clsQuestion
                ' The id goes through CUInt with no DBNull check, so a null or negative id throws
                ' inside the Try. Each other column uses IIf, which evaluates both branches but
                ' assigns only the chosen value, converted from Object to the property type at run
                ' time. For example, a null ComplexityLevel stores 0 and a null IncludesVideo
                ' stores False.
                wlObjItem.Id = CUInt(dbReader("idQuestion"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionExplanation = IIf(IsDBNull(dbReader("QuestionExplanation")), "", dbReader("QuestionExplanation"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.IncludesVideo = IIf(IsDBNull(dbReader("IncludesVideo")), False, dbReader("IncludesVideo"))
                wlObjItem.IncludesAudio = IIf(IsDBNull(dbReader("IncludesAudio")), False, dbReader("IncludesAudio"))
                wlObjItem.IncludesImage = IIf(IsDBNull(dbReader("IncludesImage")), False, dbReader("IncludesImage"))
                wlObjItem.Origin = IIf(IsDBNull(dbReader("Origin")), 0, dbReader("Origin"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))
                ' Add runs the CollectionBase type checks. Setting wlObjItem to Nothing afterwards
                ' does not affect the stored item, because the list holds its own reference.
                Me.Add(wlObjItem)
                wlObjItem = Nothing

            End While

            ' On success the command and connection are disposed, and closing the connection also
            ' ends the reader opened on it.
            dbReader = Nothing
            dbcmd.Dispose()
            dbcon.Close()
            dbcon.Dispose()
            dbcon = Nothing
        Catch e As Exception
            ' The command is disposed, and the connection is closed only if it had reached the
            ' Open state. Items read before the failure stay in the collection.
            dbcmd.Dispose()
            If dbcon.State = ConnectionState.Open Then
                dbcon.Close()
            End If
            dbcon.Dispose()
            dbcon = Nothing

            ' The original message is kept in the new message, and e becomes the inner exception.
            ' Callers therefore see the method name and can still reach the original error.
            Throw New Exception("clsQuestionsCol.Load: " & e.Message.ToString(), e)

        End Try

    End Sub


    ''' <summary>
    ''' Loads non-retired questions that are not part of any reading. The filter is subtheme ids,
    ''' else theme ids, else the subject. Subtheme wins over theme and theme over subject; a list
    ''' that is "" or "0" means that level is not used.
    ''' </summary>
    Public Sub LoadFilter(ByVal idSubject As Long, ByVal idTheme As String, ByVal idSubtheme As String, Optional ByVal onlyInteractive As Boolean = False)
        'Initialize an instance of the connection
        Dim dbcon As OleDb.OleDbConnection
        dbcon = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)

        'initialize an instance of the command, passing
        'the select statement and the connection string
        'based on this lesson you can filter by subteme or by theme or by subject
        'idTheme and idSubtheme expected 'format: (1, 2, 3, 5)

        Dim dbcmd As OleDb.OleDbCommand
        Dim wlSelectQry As String

        'set select query given de params, 
        'also validate if need to filter only for interactive questions
        If idSubtheme <> "" AndAlso idSubtheme <> "0" Then
            ' Subtheme ids take precedence: when given, idTheme and idSubject are ignored. A level
            ' counts as absent only when its text is exactly "" or "0", so "(0)" is a real filter
            ' on id 0.
            wlSelectQry = wpSelectQryFilterSubtheme
            ' ToIdList strips the caller's parentheses, so "(1, 2, 3, 5)" becomes "1, 2, 3, 5" and
            ' the template wraps it as IN (1, 2, 3, 5). ToIdList runs before the Try, so a
            ' non-numeric entry reaches the caller directly as FormatException, not wrapped.
            wlSelectQry = String.Format(wlSelectQry, ToIdList(idSubtheme))

            dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        ElseIf idTheme <> "" AndAlso idTheme <> "0" Then
            wlSelectQry = wpSelectQryFilterTheme
            ' Reached only when the subtheme list is "" or "0". Theme ids are normalised the same
            ' way.
            wlSelectQry = String.Format(wlSelectQry, ToIdList(idTheme))

            dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        Else
            ' Fallback when neither list is usable. idSubject is written straight into the
            ' template, so a value of 0 still filters, on subject 0.
            wlSelectQry = wpSelectQryFilterSubject
            wlSelectQry = String.Format(wlSelectQry, idSubject)
            dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        End If

        If onlyInteractive Then
            ' The format filter must be appended after the IN or subject condition and before
            ' ORDER BY. SQL requires WHERE conditions to come before the ORDER BY clause, which is
            ' why the ordering is added last.
            wlSelectQry = wlSelectQry & " AND Q.QuestionFormatType in (1,2,3,4,7,8,9,12) "
        End If

        ' Rows come back grouped by QuestionFormatType. Within one format, the order is whatever
        ' the database returns.
        wlSelectQry = wlSelectQry & " ORDER BY     [QuestionFormatType] "

        ' Built from the finished text, so the optional format filter and the ORDER BY are part of
        ' what runs.
        dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        dbcmd.CommandType = CommandType.Text

        Try

            dbcon.Open()
            ' Opening and reading happen inside the Try, so an error from the database, such as a
            ' missing column, ends in the Catch below.
            Dim dbReader As OleDb.OleDbDataReader =
              dbcmd.ExecuteReader()

            'use iif del microsoft to set empty values where null values are present

            While dbReader.Read()

                Dim wlObjItem = New clsQuestion
                ' Only the columns the filter templates select are read. Others, such as
                ' QuestionExplanation and the media flags, stay at their clsQuestion defaults.
                wlObjItem.Id = CUInt(dbReader("idQuestion"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))
                ' Every row here has OutOfUse = FALSE by the query's own condition, so the flag is
                ' set directly instead of being read.
                wlObjItem.OutOfUse = False
                Me.Add(wlObjItem)
                wlObjItem = Nothing

            End While

            dbReader = Nothing
            dbcmd.Dispose()
            dbcon.Close()
            dbcon.Dispose()
            dbcon = Nothing
        Catch e As Exception
            ' Same cleanup as Load: rows read before the failure remain in the collection, and the
            ' original exception becomes the inner exception.
            dbcmd.Dispose()
            If dbcon.State = ConnectionState.Open Then
                dbcon.Close()
            End If
            dbcon.Dispose()
            dbcon = Nothing

            Throw New Exception("clsQuestionsFilterCol.Load: " & e.Message.ToString(), e)

        End Try

    End Sub


    ''' <summary>
    ''' gets the questions for a written exam and validates that the questions marked as including images have an image file
    ''' </summary>

    Public Sub LoadFilterForWrittenExam(ByVal idSubject As Long, ByVal idTheme As String, ByVal idSubtheme As String, Optional ByVal onlyInteractive As Boolean = False)
        'Initialize an instance of the connection
        Dim dbcon As OleDb.OleDbConnection
        dbcon = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)

        'initialize an instance of the command, passing
        'the select statement and the connection string
        'based on this lesson you can filter by subteme or by theme or by subject
        'idTheme and idSubtheme expected 'format: (1, 2, 3, 5)

        Dim dbcmd As OleDb.OleDbCommand
        Dim wlSelectQry As String

        'set select query given de params, 
        'also validate if need to filter only for interactive questions
        If idSubtheme <> "" AndAlso idSubtheme <> "0" Then
            ' Same precedence as LoadFilter (subtheme, then theme, then subject), but using the
            ' templates that also select Media and IncludesImage.
            wlSelectQry = wpSelectQryFilter2Subtheme
            wlSelectQry = String.Format(wlSelectQry, ToIdList(idSubtheme))

            dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        ElseIf idTheme <> "" AndAlso idTheme <> "0" Then
            wlSelectQry = wpSelectQryFilter2Theme
            wlSelectQry = String.Format(wlSelectQry, ToIdList(idTheme))

            dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        Else
            wlSelectQry = wpSelectQryFilter2Subject
            wlSelectQry = String.Format(wlSelectQry, idSubject)
            dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        End If

        If onlyInteractive Then
            wlSelectQry = wlSelectQry & " AND Q.QuestionFormatType in (1,2,3,4,7,8,9,12) "
        End If

        wlSelectQry = wlSelectQry & " ORDER BY     [QuestionFormatType] "

        dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        dbcmd.CommandType = CommandType.Text

        Try

            dbcon.Open()
            Dim dbReader As OleDb.OleDbDataReader =
              dbcmd.ExecuteReader()

            'use iif del microsoft to set empty values where null values are present
 
            While dbReader.Read()

                ' IncludesImage and Media are used only for the check below. Neither is copied
                ' onto the item, so its media properties keep their defaults.
                Dim wlObjItem = New clsQuestion
                wlObjItem.Id = CUInt(dbReader("idQuestion"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))

                ' Rows without the image flag are added directly. Flagged rows are added only when
                ' Media is not null and EsArchivoDeImagen recognises its extension; otherwise the
                ' question is skipped silently, so the collection can end up with fewer questions
                ' than the query returned. For example, a flagged row with Media "map.PNG" is
                ' kept, while one with "map.txt" or no Media is dropped.
                If Not dbReader("IncludesImage") Then
                    Me.Add(wlObjItem)
                Else
                    'if IncludesImage, validate that not only the IncludesImage tag is correct, also validate
                    'that the Media is with an image format
                    If Not IsDBNull(dbReader("Media")) Then
                        ' The Media value arrives as Object and is taken as a String.
                        ' EsArchivoDeImagen returns False rather than throwing for a name without
                        ' an extension, so such rows are skipped and the load continues.
                        If EsArchivoDeImagen(dbReader("Media")) Then
                            Me.Add(wlObjItem)
                        End If
                    End If
                End If

                wlObjItem = Nothing

            End While

            dbReader = Nothing
            dbcmd.Dispose()
            dbcon.Close()
            dbcon.Dispose()
            dbcon = Nothing
        Catch e As Exception
            dbcmd.Dispose()
            If dbcon.State = ConnectionState.Open Then
                dbcon.Close()
            End If
            dbcon.Dispose()
            dbcon = Nothing

            ' Unlike the other loads, the thrown message does not include the original text, which
            ' is reachable only through InnerException.
            Throw New Exception("Error while loading questions for written exam", e)

        End Try

    End Sub

    ''' <summary>
    ''' Loads the active questions whose ids are listed in IdsIdsQuestions, which must be set first.
    ''' Only id, text, format, obligated inclusion, complexity and time are filled. An id that is
    ''' absent or out of use is simply not returned, with no error.
    ''' </summary>
    Public Sub Load_ForIdsQuestions()
        'Initialize an instance of the connection
        Dim dbcon As OleDb.OleDbConnection
        dbcon = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)

        'initialize an instance of the command, passing
        'the select statement and the connection string

        'set select query given the parameters
        Dim dbcmd As OleDb.OleDbCommand
        Dim wlSelectQry As String
        wlSelectQry = wpSelectQryListsID
        ' ToIdList runs before the Try, so a malformed or out-of-range entry in IdsIdsQuestions
        ' reaches the caller as FormatException or OverflowException rather than the wrapped
        ' exception.
        wlSelectQry = String.Format(wlSelectQry, ToIdList(wpIdsQuestions))
        dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        dbcmd.CommandType = CommandType.Text

        Try

            dbcon.Open()
            Dim dbReader As OleDb.OleDbDataReader =
              dbcmd.ExecuteReader()

            'use iif del microsoft to set empty values where null values are present

            While dbReader.Read()

                Dim wlObjItem = New clsQuestion
                ' CUInt gives the same strictness as Load: a null or negative id throws inside the
                ' Try and is wrapped.
                wlObjItem.Id = CUInt(dbReader("idQuestion"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))


                ' Results arrive in the database's order, not in the order of the ids in
                ' IdsIdsQuestions. Each id appears at most once, however often it was listed.
                Me.Add(wlObjItem)
                wlObjItem = Nothing

            End While

            dbReader = Nothing
            dbcmd.Dispose()
            dbcon.Close()
            dbcon.Dispose()
            dbcon = Nothing
        Catch e As Exception
            dbcmd.Dispose()
            If dbcon.State = ConnectionState.Open Then
                dbcon.Close()
            End If
            dbcon.Dispose()
            dbcon = Nothing

            Throw New Exception("clsQuestionsCol.Load_ForIdsQuestions: " & e.Message.ToString(), e)

        End Try

    End Sub

    ''' <summary>
    ''' Same as Load_ForIdsQuestions, but runs the template that also selects Media. The same six
    ''' fields are filled on each item, and the id list again comes from IdsIdsQuestions.
    ''' </summary>
    Public Sub Load_ForIdsQuestionsWrittenExam()
        'Initialize an instance of the connection
        Dim dbcon As OleDb.OleDbConnection
        dbcon = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)

        'initialize an instance of the command, passing
        'the select statement and the connection string

        'set select query given the parameters
        Dim dbcmd As OleDb.OleDbCommand
        Dim wlSelectQry As String
        wlSelectQry = wpSelectQryListsID2
        ' As in Load_ForIdsQuestions, this normalisation runs outside the Try, so a malformed
        ' entry is not wrapped.
        wlSelectQry = String.Format(wlSelectQry, ToIdList(wpIdsQuestions))
        dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        dbcmd.CommandType = CommandType.Text

        Try

            dbcon.Open()
            Dim dbReader As OleDb.OleDbDataReader =
              dbcmd.ExecuteReader()

            'use iif del microsoft to set empty values where null values are present

            While dbReader.Read()

                Dim wlObjItem = New clsQuestion
                wlObjItem.Id = CUInt(dbReader("idQuestion"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))

                Me.Add(wlObjItem)
                wlObjItem = Nothing

            End While

            dbReader = Nothing
            dbcmd.Dispose()
            dbcon.Close()
            dbcon.Dispose()
            dbcon = Nothing
        Catch e As Exception
            dbcmd.Dispose()
            If dbcon.State = ConnectionState.Open Then
                dbcon.Close()
            End If
            dbcon.Dispose()
            dbcon = Nothing

            Throw New Exception("clsQuestionsCol.Load_ForIdsQuestionsWrittenExam: " & e.Message.ToString(), e)

        End Try

    End Sub

    ''' <summary>
    ''' Loads every question linked to exam prmidExam through tblExam_Question, including retired
    ''' ones. An exam with no linked questions leaves the collection unchanged.
    ''' </summary>
    Public Sub LoadExamQuestions(ByVal prmidExam As UInt32)
        'Initialize an instance of the connection
        Dim dbcon As OleDb.OleDbConnection
        dbcon = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)

        'initialize an instance of the command, passing
        'the select statement and the connection string

        'set select query given the parameters
        Dim dbcmd As OleDb.OleDbCommand
        Dim wlSelectQry As String
        wlSelectQry = wpSelectQuestionsbyExam
        ' A UInt32 formats as plain digits, so the exam id can go straight into the SQL text
        ' without quoting.
        wlSelectQry = String.Format(wlSelectQry, prmidExam)
        dbcmd = New OleDb.OleDbCommand(wlSelectQry, dbcon)

        dbcmd.CommandType = CommandType.Text

        Try

            dbcon.Open()
            Dim dbReader As OleDb.OleDbDataReader =
              dbcmd.ExecuteReader()

            'use iif del microsoft to set empty values where null values are present
            While dbReader.Read()

                Dim wlObjItem = New clsQuestion
                ' Reads the same columns as Load, so items from the two methods are filled alike.
                ' OutOfUse keeps its default even for retired questions, because it is not read
                ' here.
                wlObjItem.Id = CUInt(dbReader("idQuestion"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionExplanation = IIf(IsDBNull(dbReader("QuestionExplanation")), "", dbReader("QuestionExplanation"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.IncludesVideo = IIf(IsDBNull(dbReader("IncludesVideo")), False, dbReader("IncludesVideo"))
                wlObjItem.IncludesAudio = IIf(IsDBNull(dbReader("IncludesAudio")), False, dbReader("IncludesAudio"))
                wlObjItem.IncludesImage = IIf(IsDBNull(dbReader("IncludesImage")), False, dbReader("IncludesImage"))
                wlObjItem.Origin = IIf(IsDBNull(dbReader("Origin")), 0, dbReader("Origin"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))

                Me.Add(wlObjItem)
                wlObjItem = Nothing

            End While

            dbReader = Nothing
            dbcmd.Dispose()
            dbcon.Close()
            dbcon.Dispose()
            dbcon = Nothing
        Catch e As Exception
            dbcmd.Dispose()
            If dbcon.State = ConnectionState.Open Then
                dbcon.Close()
            End If
            dbcon.Dispose()
            dbcon = Nothing

            Throw New Exception("clsQuestionsCol.LoadExamQuestions: " & e.Message.ToString(), e)

        End Try

    End Sub

    ''' <summary>
    ''' Loads the questions whose ids are in prmidsQuestions, plus every question attached to a
    ''' reading whose id is in that same list, because one list fills both placeholders of
    ''' wpSelectByQuestionList2. Passing Nothing raises NullReferenceException on the Count check,
    ''' outside the Try.
    ''' </summary>
    Public Sub LoadByidQuestionList(ByVal prmidsQuestions As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestions.Count = 0 Then Exit Sub
        Dim dbCon As OleDb.OleDbConnection = Nothing
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Dim wlSelectQry As String
        Dim wlObjItem As clsQuestion
        Dim wlListidsQuestions As String = "("
        Dim wlidQuestion As String
        wlObjItem = Nothing
        wlSelectQry = ""

        Try
            'Generate a cilclo for loading the String of Ids questions
            For Each wlidQuestion In prmidsQuestions
                ' Each element is taken as a String and passed through ToIdList, so "(5)" and " 5
                ' " both give "5". A non-numeric element throws inside the Try and is wrapped.
                ' After two elements "3" and "8", the text is "(3, 8, ".
                wlListidsQuestions = wlListidsQuestions & ToIdList(wlidQuestion) & ", "
            Next
            'Trim and Remove the lats coma in the string 
            wlListidsQuestions = Trim(wlListidsQuestions).Remove(Len(Trim(wlListidsQuestions)) - 1)
            'Add close parentesis in the String 
            wlListidsQuestions = wlListidsQuestions & ")"

            'set select query given the parameters
            wlSelectQry = wpSelectByQuestionList2
            ' Trimming and then removing the last character turned "(3, 8, " into "(3, 8", and the
            ' closing parenthesis made "(3, 8)". That parenthesised list is what both In clauses
            ' of the template expect.
            wlSelectQry = String.Format(wlSelectQry, wlListidsQuestions, wlListidsQuestions)


            ' The connection and command are created inside the Try, so the Catch must test them
            ' for Nothing before releasing them.
            dbCon = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
            dbCmd = New OleDb.OleDbCommand(wlSelectQry, dbCon)

            dbCon.Open()
            dbReader = dbCmd.ExecuteReader()

            'use iif del microsoft to set empty values where null values are present
            While dbReader.Read()
                wlObjItem = New clsQuestion
                ' Unlike Load, the id is read through IIf, so a null id gives 0 instead of an
                ' exception.
                wlObjItem.Id = IIf(IsDBNull(dbReader("idQuestion")), 0, dbReader("idQuestion"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionExplanation = IIf(IsDBNull(dbReader("QuestionExplanation")), "", dbReader("QuestionExplanation"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.IncludesVideo = IIf(IsDBNull(dbReader("IncludesVideo")), False, dbReader("IncludesVideo"))
                wlObjItem.IncludesAudio = IIf(IsDBNull(dbReader("IncludesAudio")), False, dbReader("IncludesAudio"))
                wlObjItem.IncludesImage = IIf(IsDBNull(dbReader("IncludesImage")), False, dbReader("IncludesImage"))
                wlObjItem.Origin = IIf(IsDBNull(dbReader("Origin")), 0, dbReader("Origin"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))
                ' Media is stored as the file name without checking its extension or existence. A
                ' null value becomes "".
                wlObjItem.QuestionMediaFileName = IIf(IsDBNull(dbReader("Media")), "", dbReader("Media"))
                Me.Add(wlObjItem)
                wlObjItem = Nothing
            End While

            dbReader.Close()
            dbReader = Nothing
            dbCmd.Dispose()
            dbCmd = Nothing

            If dbCon.State = ConnectionState.Open Then
                dbCon.Close()
            End If
            dbCon = Nothing

        Catch ex As Exception

            ' Each object is checked for Nothing because the failure may come before it was
            ' created, for example while building the id list.
            If dbReader IsNot Nothing Then dbReader.Close()
            dbReader = Nothing
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing


            If dbCon IsNot Nothing AndAlso dbCon.State = ConnectionState.Open Then
                dbCon.Close()
            End If
            dbCon = Nothing

            ' The prefix comes from the runtime type name, so a derived class would report under
            ' its own name.
            Throw New Exception(Me.GetType.ToString & ".LoadByidQuestionList: " & ex.Message, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Finds questions by exact text, including retired ones. Trimmed text longer than 250
    ''' characters is compared with QuestionDetailText, and shorter or equal text with QuestionText,
    ''' so a 300-character string searches the detail column while a 40-character one searches the
    ''' short text. The length test uses the trimmed text, but the comparison uses the text as
    ''' given, so surrounding spaces must match as well.
    ''' </summary>
    Public Sub LoadBy(ByVal prmQuestionText As String)
        Dim dbCon As OleDb.OleDbConnection = Nothing
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Dim wlObjItem As clsQuestion
        ' Starting with " 1 = 1 " lets every later condition be appended with a leading AND.
        Dim wlWhere As String = " 1 = 1 "
        Dim wlSQL As String = ""
        Try
            ' A Nothing argument passes this test as length 0, then fails on Replace inside the
            ' Try and is wrapped.
            If Len(Trim(prmQuestionText)) > 250 Then
                ' Doubling single quotes keeps the value inside its SQL string literal, so it's
                ' becomes 'it''s'.
                prmQuestionText = prmQuestionText.Replace("'", "''")
                wlWhere = wlWhere & " AND [QuestionDetailText] = '" & prmQuestionText & "'"
            Else
                prmQuestionText = prmQuestionText.Replace("'", "''")
                wlWhere = wlWhere & " AND [QuestionText] = '" & prmQuestionText & "'"

            End If

            wlSQL = wpSelectBy
            ' wlWhere replaces {0} whole, giving WHERE 1 = 1 AND [QuestionText] = '...' or the
            ' same with QuestionDetailText.
            wlSQL = String.Format(wlSQL, wlWhere)

            dbCon = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
            dbCmd = New OleDb.OleDbCommand(wlSQL, dbCon)
            dbCmd.CommandType = CommandType.Text
            dbCon.Open()
            ' Several rows can carry the same text, and each one is added.
            dbReader = dbCmd.ExecuteReader()

            While dbReader.Read
                wlObjItem = New clsQuestion

                wlObjItem.Id = IIf(IsDBNull(dbReader("idQuestion")), 0, dbReader("idQuestion"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionExplanation = IIf(IsDBNull(dbReader("QuestionExplanation")), "", dbReader("QuestionExplanation"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.IncludesVideo = IIf(IsDBNull(dbReader("IncludesVideo")), False, dbReader("IncludesVideo"))
                wlObjItem.IncludesAudio = IIf(IsDBNull(dbReader("IncludesAudio")), False, dbReader("IncludesAudio"))
                wlObjItem.IncludesImage = IIf(IsDBNull(dbReader("IncludesImage")), False, dbReader("IncludesImage"))
                wlObjItem.Origin = IIf(IsDBNull(dbReader("Origin")), 0, dbReader("Origin"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                ' OutOfUse is read from the row here because wpSelectBy does not exclude retired
                ' questions.
                wlObjItem.OutOfUse = IIf(IsDBNull(dbReader("OutOfUse")), False, dbReader("OutOfUse"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))
                wlObjItem.QuestionMediaFileName = IIf(IsDBNull(dbReader("Media")), "", dbReader("Media"))
                Me.Add(wlObjItem)
                wlObjItem = Nothing
            End While

            dbReader.Close()
            dbReader = Nothing
            dbCmd.Dispose()
            dbCmd = Nothing
            If dbCon.State = ConnectionState.Open Then
                dbCon.Close()
            End If
            dbCon.Dispose()
            dbCon = Nothing

        Catch ex As Exception

            ' Members may still be Nothing if the failure happened before they were created, hence
            ' the checks.
            If dbReader IsNot Nothing Then dbReader.Close()

            dbReader = Nothing
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            If dbCon IsNot Nothing AndAlso dbCon.State = ConnectionState.Open Then
                dbCon.Close()

            End If
            If dbCon IsNot Nothing Then dbCon.Dispose()
            dbCon = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)


        End Try
    End Sub

    ''' <summary>
    ''' Narrows the exact QuestionText match to one subtheme and one reference. Unlike the
    ''' single-argument overload, it never switches to QuestionDetailText, whatever the text length.
    ''' </summary>
    Public Sub LoadBy(ByVal prmQuestionText As String, ByVal prmIdSubTheme As UInt32, ByVal prmIdReference As UInt32)
        Dim dbCon As OleDb.OleDbConnection = Nothing
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Dim wlObjItem As clsQuestion
        Dim wlWhere As String = " 1 = 1 "
        Dim wlSQL As String = ""
        Try
            ' Same quote doubling as the single-argument overload, so an apostrophe in the text
            ' stays inside the literal.
            prmQuestionText = prmQuestionText.Replace("'", "''")
            wlWhere = wlWhere & " AND [QuestionText] = '" & prmQuestionText & "'"


            ' UInt32 values are concatenated as plain digits, so subtheme 12 and reference 3 add
            ' AND idSubTheme = 12 AND idReference = 3. A question with a null idSubtheme or
            ' idReference cannot match, because equality with NULL is never true in SQL.
            wlWhere = wlWhere & " AND idSubTheme = " & prmIdSubTheme & " AND idReference = " & prmIdReference

            wlSQL = wpSelectBy
            ' The full condition fills the single placeholder of wpSelectBy.
            wlSQL = String.Format(wlSQL, wlWhere)

            dbCon = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
            dbCmd = New OleDb.OleDbCommand(wlSQL, dbCon)
            dbCmd.CommandType = CommandType.Text
            dbCon.Open()
            dbReader = dbCmd.ExecuteReader()

            While dbReader.Read
                wlObjItem = New clsQuestion

                wlObjItem.Id = IIf(IsDBNull(dbReader("idQuestion")), 0, dbReader("idQuestion"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionExplanation = IIf(IsDBNull(dbReader("QuestionExplanation")), "", dbReader("QuestionExplanation"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.IncludesVideo = IIf(IsDBNull(dbReader("IncludesVideo")), False, dbReader("IncludesVideo"))
                wlObjItem.IncludesAudio = IIf(IsDBNull(dbReader("IncludesAudio")), False, dbReader("IncludesAudio"))
                wlObjItem.IncludesImage = IIf(IsDBNull(dbReader("IncludesImage")), False, dbReader("IncludesImage"))
                wlObjItem.Origin = IIf(IsDBNull(dbReader("Origin")), 0, dbReader("Origin"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                wlObjItem.OutOfUse = IIf(IsDBNull(dbReader("OutOfUse")), False, dbReader("OutOfUse"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))
                wlObjItem.QuestionMediaFileName = IIf(IsDBNull(dbReader("Media")), "", dbReader("Media"))
                Me.Add(wlObjItem)
                wlObjItem = Nothing
            End While

            dbReader.Close()
            dbReader = Nothing
            dbCmd.Dispose()
            dbCmd = Nothing
            If dbCon.State = ConnectionState.Open Then
                dbCon.Close()
            End If
            dbCon.Dispose()
            dbCon = Nothing

        Catch ex As Exception
            If dbReader IsNot Nothing Then dbReader.Close()

            dbReader = Nothing
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            If dbCon IsNot Nothing AndAlso dbCon.State = ConnectionState.Open Then
                dbCon.Close()

            End If
            If dbCon IsNot Nothing Then dbCon.Dispose()
            dbCon = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)


        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as the three-argument LoadBy, but it matches QuestionDetailText, whatever the
    ''' text length. Its wrapped error message carries the LoadBy prefix, so both methods report
    ''' under that name.
    ''' </summary>
    Public Sub LoadBy2(ByVal prmQuestionDetailText As String, ByVal prmIdSubTheme As UInt32, ByVal prmIdReference As UInt32)
        Dim dbCon As OleDb.OleDbConnection = Nothing
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Dim wlObjItem As clsQuestion
        Dim wlWhere As String = " 1 = 1 "
        Dim wlSQL As String = ""
        Try
            ' Quotes are doubled here too, so detail text containing apostrophes still forms one
            ' SQL literal.
            prmQuestionDetailText = prmQuestionDetailText.Replace("'", "''")
            wlWhere = wlWhere & " AND [QuestionDetailText] = '" & prmQuestionDetailText & "'"


            ' The subtheme and reference conditions are identical to the three-argument LoadBy,
            ' including the rule that null ids never match.
            wlWhere = wlWhere & " AND idSubTheme = " & prmIdSubTheme & " AND idReference = " & prmIdReference

            wlSQL = wpSelectBy
            wlSQL = String.Format(wlSQL, wlWhere)

            dbCon = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
            dbCmd = New OleDb.OleDbCommand(wlSQL, dbCon)
            dbCmd.CommandType = CommandType.Text
            dbCon.Open()
            dbReader = dbCmd.ExecuteReader()

            While dbReader.Read
                wlObjItem = New clsQuestion

                wlObjItem.Id = IIf(IsDBNull(dbReader("idQuestion")), 0, dbReader("idQuestion"))
                wlObjItem.Reference.Id = IIf(IsDBNull(dbReader("idReference")), 0, dbReader("idReference"))
                wlObjItem.Theme.Id = IIf(IsDBNull(dbReader("idTheme")), 0, dbReader("idTheme"))
                wlObjItem.Subtheme.Id = IIf(IsDBNull(dbReader("idSubtheme")), 0, dbReader("idSubtheme"))
                wlObjItem.QuestionText = IIf(IsDBNull(dbReader("QuestionText")), "", dbReader("QuestionText"))
                wlObjItem.QuestionDetailText = IIf(IsDBNull(dbReader("QuestionDetailText")), "", dbReader("QuestionDetailText"))
                wlObjItem.QuestionExplanation = IIf(IsDBNull(dbReader("QuestionExplanation")), "", dbReader("QuestionExplanation"))
                wlObjItem.QuestionFormatType = IIf(IsDBNull(dbReader("QuestionFormatType")), 0, dbReader("QuestionFormatType"))
                wlObjItem.IncludesVideo = IIf(IsDBNull(dbReader("IncludesVideo")), False, dbReader("IncludesVideo"))
                wlObjItem.IncludesAudio = IIf(IsDBNull(dbReader("IncludesAudio")), False, dbReader("IncludesAudio"))
                wlObjItem.IncludesImage = IIf(IsDBNull(dbReader("IncludesImage")), False, dbReader("IncludesImage"))
                wlObjItem.Origin = IIf(IsDBNull(dbReader("Origin")), 0, dbReader("Origin"))
                wlObjItem.ComplexityLevel = IIf(IsDBNull(dbReader("ComplexityLevel")), 0, dbReader("ComplexityLevel"))
                wlObjItem.ObligatedInclusion = IIf(IsDBNull(dbReader("ObligatedInclusion")), False, dbReader("ObligatedInclusion"))
                wlObjItem.OutOfUse = IIf(IsDBNull(dbReader("OutOfUse")), False, dbReader("OutOfUse"))
                wlObjItem.QuestionTime = IIf(IsDBNull(dbReader("QuestionTime")), 0, dbReader("QuestionTime"))
                wlObjItem.QuestionMediaFileName = IIf(IsDBNull(dbReader("Media")), "", dbReader("Media"))
                Me.Add(wlObjItem)
                wlObjItem = Nothing
            End While

            dbReader.Close()
            dbReader = Nothing
            dbCmd.Dispose()
            dbCmd = Nothing
            If dbCon.State = ConnectionState.Open Then
                dbCon.Close()
            End If
            dbCon.Dispose()
            dbCon = Nothing

        Catch ex As Exception
            If dbReader IsNot Nothing Then dbReader.Close()

            dbReader = Nothing
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            If dbCon IsNot Nothing AndAlso dbCon.State = ConnectionState.Open Then
                dbCon.Close()

            End If
            If dbCon IsNot Nothing Then dbCon.Dispose()
            dbCon = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)


        End Try
    End Sub


    ''' <summary>
    ''' Normalises a comma-separated id list for an SQL IN clause. Outer parentheses and blanks are
    ''' removed, and each entry is parsed as a Long and written back in invariant form, so only
    ''' digits with an optional sign reach the SQL. For example, " (1, 2,,007) " becomes "1, 2, 7".
    ''' Nothing gives "", a non-numeric entry raises FormatException, and a value outside the Long
    ''' range raises OverflowException.
    ''' </summary>
    Private Shared Function ToIdList(ByVal prmIds As String) As String
        If prmIds Is Nothing Then Return ""
        ' Collects the normalised entries so they can be joined once at the end.
        Dim wlIds As New System.Collections.Generic.List(Of String)
        ' TrimStart and TrimEnd remove every leading "(" and trailing ")", so "((4))" also yields
        ' "4". Empty tokens from doubled commas are skipped by the test below.
        For Each wlToken As String In prmIds.Trim().TrimStart("("c).TrimEnd(")"c).Split(","c)
            If wlToken.Trim() <> "" Then
                ' Parsing and re-printing with the invariant culture keeps culture-specific signs
                ' and separators out of the output. NumberStyles.Integer allows surrounding white
                ' space and a leading sign, so "-3" is accepted.
                wlIds.Add(Long.Parse(wlToken.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        ' Joining with ", " gives the spacing the templates expect. An input with no entries
        ' returns "".
        Return String.Join(", ", wlIds)
    End Function

    ''' <summary>
    ''' determines if the given file is an image
    ''' </summary>

    Public Function EsArchivoDeImagen(ByVal prmFullName As String) As Boolean
        ' The result starts as False, so any extension not listed below, or any error, means the
        ' file is not an image.
        Dim wlEsImagen As Boolean = False

        Try
            ' The extension is everything from the last dot, lower-cased, so "scan.JPG" gives
            ' ".jpg" and "a.b.png" gives ".png". A name without a dot makes LastIndexOf return -1,
            ' Substring then throws, and the Catch returns False; a Nothing argument also ends in
            ' the Catch. A dot inside a folder name, as in "dir.v2\file", yields ".v2\file", which
            ' matches nothing.
            Select Case prmFullName.Substring(prmFullName.LastIndexOf(".")).ToLower
                Case ".gif"
                    wlEsImagen = True
                Case ".jpeg"
                    wlEsImagen = True
                Case ".png"
                    wlEsImagen = True
                Case ".tiff"
                    wlEsImagen = True
                Case ".art"
                    wlEsImagen = True
                Case ".cin"
                    wlEsImagen = True
                Case ".cpt"
                    wlEsImagen = True
                Case ".dpx"
                    wlEsImagen = True
                Case ".exr"
                    wlEsImagen = True
                Case ".fpx"
                    wlEsImagen = True
                Case ".iff"
                    wlEsImagen = True
                Case ".ilbm"
                    wlEsImagen = True
                Case ".lbm"
                    wlEsImagen = True
                Case ".jpg"
                    wlEsImagen = True
                Case ".jpg2"
                    wlEsImagen = True
                Case ".jp2"
                    wlEsImagen = True
                Case ".mng"
                    wlEsImagen = True
                Case ".pbm"
                    wlEsImagen = True
                Case ".pcd"
                    wlEsImagen = True
                Case ".pcx"
                    wlEsImagen = True
                Case ".pgm"
                    wlEsImagen = True
                Case ".ppm"
                    wlEsImagen = True
                Case ".psd"
                    wlEsImagen = True
                Case ".tga"
                    wlEsImagen = True
                Case ".tpic"
                    wlEsImagen = True
                Case ".tif"
                    wlEsImagen = True
                Case ".wbmp"
                    wlEsImagen = True
                Case ".xbm"
                    wlEsImagen = True
                Case ".xcf"
                    wlEsImagen = True
                Case ".xpm"
                    wlEsImagen = True
                Case ".bmp"
                    wlEsImagen = True
                Case ".ico"
                    wlEsImagen = True
                ' Extensions are compared exactly, so a trailing space or any spelling not listed
                ' here returns False.
                Case Else
                    wlEsImagen = False
            End Select
        Catch ex As Exception
            ' Any exception is reported as "not an image". A caller such as
            ' LoadFilterForWrittenExam therefore skips that question instead of failing the whole
            ' load.
            Return False
        End Try

        Return wlEsImagen

    End Function
#End Region

End Class
