' Holds a typed list of clsReference objects and fills it from the reference table through OleDb
' queries. To use LoadBy, callers first set the write-only filter properties, then pass True for
' each field that should filter. Load takes no criteria, and LoadByidQuestionList and the LoadBy2
' overloads take theirs as arguments. Each loader puts a WHERE clause into a query template with
' String.Format, turns every row into a new clsReference and appends it with Add, which runs the
' type checks in the On* overrides. No loader clears the list first, so calling loaders again adds
' more items after those already held.
Imports System.Data.OleDb

''' <summary>
''' Storage is the inherited List, so every add, set and remove made through List passes through the
''' OnValidate, OnInsert, OnSet and OnRemove hooks below.
''' </summary>
Public Class clsReferencesCol
    Inherits System.Collections.CollectionBase

    Default Public Property Item(ByVal index As Integer) As clsReference
        ' The Get property enables retrieval of an 
        ' existing clsReference object based on its position in the collection.
        ' No validation is used for indexes out of bound!!!!!
        ' @param index Index of object to retrieve.
        Get
            ' An index below zero, or at or above Count, makes the underlying list throw
            ' ArgumentOutOfRangeException; the CType relies on the hooks having admitted only
            ' clsReference objects.
            Return CType(List.Item(index), clsReference)
        End Get

        ' The Set property enables you to overwrite an existing clsReference
        ' Set method enables you to update an  existing clsReference
        ' based on its position within the collection.
        ' @param index Position of the clsReference to update.
        ' @param value The new value for the speicifed clsReference.
        Set(ByVal value As clsReference)
            ' Assigning through List runs OnValidate and then OnSet, so a value of another type is
            ' refused before it replaces the old element.
            List.Item(index) = value
        End Set
    End Property

    ' Adds an object to the end of the clsReferencesCol.
    ' @param value An instance of clsReference.
    ' @return The index at which the new element was added.
    Public Function Add(ByVal value As clsReference) As Integer
        ' List.Add runs OnValidate and OnInsert before storing, and returns the previous Count;
        ' for example, it returns 3 when three items were already held.
        Return List.Add(value)
    End Function

    ' Returns the index of a clsReference object in the clsReferencesCol.
    ' @param value An instance of clsReference to find.
    ' @return The index of the specified object.
    Public Function indexof(ByVal value As clsReference) As Integer
        ' Matching uses the element's Equals, and -1 is returned when no element matches.
        Return (List.IndexOf(value))
    End Function

    ' Removes a specified clsReference object from the clsReferencesCol.
    ' @param value An instance of clsReference.
    Public Sub Remove(ByVal value As clsReference)
        ' CollectionBase runs OnValidate, then throws ArgumentException if the value is not in the
        ' list; OnRemove runs only for a value that is found.
        List.Remove(value)
    End Sub

    ' Checks to see if a clsReference  object is in the clsReferencesCol.
    ' @param value The clsReference to search for in the collection.
    ' @return True if the clsReference is found in the collection; otherwise, False.
    Public Function Contains(ByVal Value As clsReference) As Boolean
        ' Uses the same Equals-based matching as indexof.
        Return List.Contains(Value)
    End Function

    ' Perform additional custom processes before inserting a new clsReference
    ' to the clsReferencesCol.
    ' @param index The index at which to insert value.
    ' @param value The new value of the element at index.
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Compares the exact runtime type, so an object of a class derived from clsReference is
        ' refused here just as OnValidate refuses it.
        If value.GetType IsNot System.Type.GetType("GarneTo.clsReference") Then
            Throw New ArgumentException("Value must be of type clsReference.", "value")
        End If
    End Sub

    ' Perform additional custom processes before removing an existing clsReference
    ' from the clsReferencesCol.
    ' @param index The index at which to remove value.
    ' @param value The value to remove at index.
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        ' Same exact-type test, applied to the element about to be removed.
        If value.[GetType]() IsNot System.Type.GetType("GarneTo.clsReference") Then
            Throw New ArgumentException("Value must be of type clsReference.", "value")
        End If
    End Sub

    ' Perform additional custom processes before setting a clsReferencesCol.
    ' @param index The index at which to set value.
    ' @param oldValue Current value of the element at index.
    ' @param newValue New value of the element at index.
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        ' Only the incoming value is tested; oldValue is not examined.
        If newValue.[GetType]() IsNot System.Type.GetType("GarneTo.clsReference") Then
            Throw New ArgumentException("newValue must be of type clsReference.", "newValue")
        End If
    End Sub


    ' Perform additional custom processes when validating a clsReferencesCol element.
    ' @param value The Object to validate.
    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' CollectionBase calls this before every insert, set and remove, so this test guards all
        ' three paths. A Nothing value fails at the GetType call with NullReferenceException
        ' instead of reaching the ArgumentException.
        If value.[GetType]() IsNot System.Type.GetType("GarneTo.clsReference") Then
            Throw New ArgumentException("value must be of type clsReference.")
        End If
    End Sub

#Region " Properties "

    ' DataBase field [idReference]
    Private wpIdReference As UInt32
    ''' <summary>
    ''' Filter value that LoadBy uses when prmIdReference is True. There is no getter because these
    ''' filter fields are written only through the properties and read only by LoadBy.
    ''' </summary>
    Public WriteOnly Property IdReference() As UInt32
        Set(ByVal value As UInt32)
            wpIdReference = value
        End Set
    End Property

    ' DataBase field idReferenceType
    Private wpIdReferenceType As UInt32
    ''' <summary>
    ''' Used by LoadBy when prmIdReferenceType is True; spliced into the SQL as digits.
    ''' </summary>
    Public WriteOnly Property IdReferenceType() As UInt32
        Set(ByVal value As UInt32)
            wpIdReferenceType = value
        End Set
    End Property

    ' DataBase field IdSubject
    Private wpIdSubject As UInt32
    ''' <summary>
    ''' Matched against S.[idSubject], which LoadBy reaches through the question, subtheme and theme
    ''' joins.
    ''' </summary>
    Public WriteOnly Property IdSubject() As UInt32
        Set(ByVal value As UInt32)
            wpIdSubject = value
        End Set
    End Property

    ' DataBase field IdTheme
    Private wpIdTheme As UInt32
    ''' <summary>
    ''' Matched against T.[idTheme] when prmidTheme is True.
    ''' </summary>
    Public WriteOnly Property idTheme() As UInt32
        Set(ByVal value As UInt32)
            wpIdTheme = value
        End Set
    End Property

    ' DataBase field idSubTheme
    Private wpidSubTheme As UInt32
    ''' <summary>
    ''' Matched against ST.[idSubTheme] when prmidSubTheme is True.
    ''' </summary>
    Public WriteOnly Property idSubTheme() As UInt32
        Set(ByVal value As UInt32)
            wpidSubTheme = value
        End Set
    End Property

    ' DataBase field [ReferenceTitle]
    Private wpReferenceTitle As String
    ''' <summary>
    ''' Text filters such as this one reach the database as an OleDb parameter value, not as text
    ''' inside the SQL.
    ''' </summary>
    Public WriteOnly Property ReferenceTitle() As String
        Set(ByVal value As String)
            wpReferenceTitle = value
        End Set
    End Property

    ' DataBase field Author
    Private wpAuthor As String
    Public WriteOnly Property Author() As String
        Set(ByVal value As String)
            wpAuthor = value
        End Set
    End Property

    ' DataBase field Publisher
    Private wpPublisher As String
    Public WriteOnly Property Publisher() As String
        Set(ByVal value As String)
            wpPublisher = value
        End Set
    End Property

    ' DataBase field PublisherDate
    Private wpPublisherDate As String
    Public WriteOnly Property PublisherDate() As String
        Set(ByVal value As String)
            wpPublisherDate = value
        End Set
    End Property

    ' DataBase field [Comment]
    Private wpComment As String
    Public WriteOnly Property Comment() As String
        Set(ByVal value As String)
            wpComment = value
        End Set
    End Property

    ' Database column [OutOfUse]
    Private wpOutOfUse As Boolean
    ''' <summary>
    ''' Spliced into the SQL as the Boolean's text form, True or False, when prmOutOfUse is True.
    ''' </summary>
    Public WriteOnly Property OutOfUse() As Boolean
        Set(ByVal value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

#End Region

    ' Query string to select data from database
    Private wpSelectQry As String = " SELECT " & _
                                    "  [idReference] " & _
                                    " , " & _
                                    "       [idReferenceType] " & _
                                    " , " & _
                                    "       [ReferenceTitle] " & _
                                    " , " & _
                                    "       [Author] " & _
                                    " , " & _
                                    "       [Publisher] " & _
                                    " , " & _
                                    "       [PublisherDate] " & _
                                    " , " & _
                                    "       [Comment] " & _
                                    " , " & _
                                    "       [OutOfUse] " & _
                                    " FROM " & _
                                    "    tblReference " & _
                                    " ORDER BY [ReferenceTitle] "

    ' Query string to select data from database
    Private wpSelectByQry As String = _
    " SELECT DISTINCT R.[idReference] " & _
    ",R.[idReferenceType] " & _
    ",R.[ReferenceTitle] " & _
    ",R.[Author] " & _
    ",R.[Publisher] " & _
    ",R.[PublisherDate] " & _
    ",R.[Comment] " & _
    ",R.[OutOfUse] " & _
    "FROM (((( tblReference As R " & _
    "LEFT JOIN tblQuestion As Q " & _
    "ON Q.[idReference] = R.[idReference] ) " & _
    "LEFT JOIN tblSubTheme As  ST " & _
    "ON ST.[idSubTheme] = Q.[idSubtheme] ) " & _
    "LEFT JOIN tblTheme As T " & _
    "ON T.[idTheme] = ST.[idTheme] ) " & _
    "LEFT JOIN tblSubject As S " & _
    "ON S.[idSubject] = T.[idSubject] ) " & _
    "WHERE {0}"

    ' Query string to select data from database
    Private wpSelectByQuestionList As String = _
      " SELECT DISTINCT " & _
      "              R.[idReference]  , " & _
      "           R.[idReferenceType]  , " & _
      "           R.[ReferenceTitle]  , " & _
      "           R.[Author]  , " & _
      "           R.[Publisher]  , " & _
      "           R.[PublisherDate]  , " & _
      "           R.[Comment]  , " & _
      "           R.[OutOfUse]  " & _
      "FROM         tblReference As R  " & _
      "INNER JOIN   tblQuestion As Q  " & _
      "ON           R.[idReference] = Q.[idReference]  " & _
      "WHERE        {0} "

    ' Query string to select data from database
    Private wpSelectBy As String = _
  " SELECT " & _
  "[idReference] " & _
  " ,      [idReferenceType] " & _
  " ,      [ReferenceTitle] " & _
  " ,      [Author] " & _
  " ,      [Publisher] " & _
  " ,      [PublisherDate] " & _
  " ,      [Comment] " & _
  " ,      [OutOfUse] " & _
  " FROM " & _
  "  tblReference " & _
  " WHERE " & _
  " {0} "

    ' Constructor for clsReferencesCol
    Public Sub New()
        ' initialise field
        wpIdReference = 0
        ' These defaults decide the filter when a LoadBy flag is passed without setting its
        ' property; for example, LoadBy(prmIdReference:=True) on a fresh instance adds
        ' R.[idReference] = 0.
        wpIdReferenceType = 0
        wpIdSubject = 0
        wpIdTheme = 0
        wpidSubTheme = 0
        wpReferenceTitle = ""
        wpAuthor = ""
        wpPublisher = ""
        wpPublisherDate = ""
        wpComment = ""
        wpOutOfUse = False
    End Sub

    ' Load all the references
    Public Sub Load()
        ' Declare instance of connection
        Dim wloConnection As OleDbConnection = New OleDbConnection(clsGeneral.ConnectionString())

        ' Declare instance of command type
        Dim wloCommand As OleDbCommand = New OleDbCommand(wpSelectQry, wloConnection)

        ' Define the command type
        wloCommand.CommandType = CommandType.Text

        ' wpSelectQry returns every row ordered by ReferenceTitle, so the new items follow any
        ' already in the list, in title order.
        Try
            ' Open connection
            wloConnection.Open()

            ' Run the query
            Dim loDr As OleDbDataReader = wloCommand.ExecuteReader()

            ' Cycle thru the datareader
            While (loDr.Read())

                ' Declare instance of element
                Dim loReference As clsReference = New clsReference()
                loReference.Id = loDr("idReference")
                ' IIf evaluates both arguments, so the column is read either way; DBNull becomes 0
                ' here and becomes empty text or False for the columns below.
                loReference.ReferenceType.Id = IIf(IsDBNull(loDr("idReferenceType")), 0, loDr("idReferenceType"))
                ' Load calls ReferenceType.Load once per row, after its Id is set; the other
                ' loaders in this class set only the Id.
                loReference.ReferenceType.Load()
                loReference.ReferenceTitle = IIf(IsDBNull(loDr("ReferenceTitle")), "", loDr("ReferenceTitle"))
                loReference.Author = IIf(IsDBNull(loDr("Author")), "", loDr("Author"))
                loReference.Publisher = IIf(IsDBNull(loDr("Publisher")), "", loDr("Publisher"))
                loReference.PublisherDate = IIf(IsDBNull(loDr("PublisherDate")), "", loDr("PublisherDate"))
                loReference.Comment = IIf(IsDBNull(loDr("Comment")), "", loDr("Comment"))
                loReference.OutOfUse = IIf(IsDBNull(loDr("OutOfUse")), False, loDr("OutOfUse"))
                ' Me.Add passes the new object through OnValidate and OnInsert.
                Me.Add(loReference)
                ' Destroy the object
                loReference = Nothing
            End While

            loDr = Nothing

            ' Destroy
            wloCommand.Dispose()

            ' Close the connection
            wloConnection.Close()
            wloConnection.Dispose()
            wloConnection = Nothing

        Catch ex As Exception

            ' Destroy
            wloCommand.Dispose()

            ' Close the connection
            If wloConnection.State = ConnectionState.Open Then wloConnection.Close()
            wloConnection.Dispose()
            wloConnection = Nothing

            ' The connection is closed and disposed before rethrowing; the new message is prefixed
            ' with the method name and the original exception is kept as InnerException.
            Throw New Exception("clsReferencesCol.Load: " & ex.Message.ToString(), ex)
        End Try
    End Sub

    ' Load references by the selected fields
    Public Sub LoadBy( _
      Optional ByVal prmIdReference As Boolean = False _
    , Optional ByVal prmIdReferenceType As Boolean = False _
    , Optional ByVal prmReferenceTitle As Boolean = False _
    , Optional ByVal prmAuthor As Boolean = False _
    , Optional ByVal prmPublisher As Boolean = False _
    , Optional ByVal prmPublisherDate As Boolean = False _
    , Optional ByVal prmComment As Boolean = False _
    , Optional ByVal prmidSubject As Boolean = False _
    , Optional ByVal prmidTheme As Boolean = False _
    , Optional ByVal prmidSubTheme As Boolean = False _
    , Optional ByVal prmOutOfUse As Boolean = False)

        ' Declare instance of connection
        Dim wloConnection As OleDbConnection = Nothing
        Dim wloCommand As OleDbCommand = Nothing
        Dim loReferences As OleDbDataReader = Nothing

        ' Define fixed elements
        Dim wvCondiciones As String = " 1 = 1 "
        Dim wvSQLText As String = ""
        Dim wloElement As clsReference = Nothing
        ' Values for the ? placeholders, queued in the same order the placeholders are appended to
        ' the condition. OleDb binds them by position, so this order must match.
        Dim wloParameters As New List(Of Object)

        ' Every condition begins with AND after the fixed 1 = 1, so any subset of flags yields
        ' valid SQL; with no flags all references are returned.
        Try
            ' Compose "where" condition with the parameters
            If prmIdReference Then
                ' Numeric ids are UInt32 and are concatenated as digits. The R, S, T and ST
                ' prefixes are the aliases defined in wpSelectByQry.
                wvCondiciones &= _
                  " AND R.[idReference] = " & wpIdReference
            End If
            If prmIdReferenceType Then
                wvCondiciones &= _
                  " AND R.[idReferenceType] = " & wpIdReferenceType
            End If
            If prmReferenceTitle Then
                ' Text criteria append a ? placeholder and queue their value, keeping placeholder
                ' order and list order together.
                wvCondiciones &= _
                  " AND R.[ReferenceTitle] = ?"
                wloParameters.Add(wpReferenceTitle)
            End If
            If prmAuthor Then
                wvCondiciones &= _
                   " AND R.[Author] = ?"
                wloParameters.Add(wpAuthor)
            End If
            If prmPublisher Then
                wvCondiciones &= _
                   " AND R.[Publisher] = ?"
                wloParameters.Add(wpPublisher)
            End If
            If prmPublisherDate Then
                wvCondiciones &= _
                   " AND R.[PublisherDate] = ?"
                wloParameters.Add(wpPublisherDate)
            End If
            If prmComment Then
                wvCondiciones &= _
                   " AND R.[Comment] = ?"
                wloParameters.Add(wpComment)
            End If
            If prmidSubject Then
                ' Subject, theme and subtheme come from the left-joined question rows. A reference
                ' with no question has Null there, so any of these three filters excludes it.
                wvCondiciones &= _
                  " AND S.[idSubject] = " & wpIdSubject
            End If
            If prmidTheme Then
                wvCondiciones &= _
                  " AND T.[idTheme] = " & wpIdTheme
            End If
            If prmidSubTheme Then
                wvCondiciones &= _
                  " AND ST.[idSubTheme] = " & wpidSubTheme
            End If
            If prmOutOfUse Then
                ' A Boolean concatenates as True or False.
                wvCondiciones &= _
                   " AND R.[OutOfUse] = " & wpOutOfUse
            End If

            ' wpSelectByQry left-joins questions, subthemes, themes and subjects to each
            ' reference. It selects only reference columns with DISTINCT, so a reference cited by
            ' several questions comes back as one row.
            wvSQLText = wpSelectByQry
            ' For example, with IdReferenceType = 4, Author = "X" and both flags True, {0} becomes
            ' " 1 = 1  AND R.[idReferenceType] = 4 AND R.[Author] = ?" and wloParameters holds
            ' "X".
            wvSQLText = String.Format(wvSQLText, wvCondiciones)

            ' Open connection
            wloConnection = New OleDbConnection(clsGeneral.ConnectionString())

            ' Declare instance of command
            wloCommand = New OleDbCommand(wvSQLText, wloConnection)

            ' Define the command type
            wloCommand.CommandType = CommandType.Text

            ' Add the text values of the condition
            For Each loValue As Object In wloParameters
                ' The "?" name is not used for matching; each value binds to the next placeholder
                ' in order.
                wloCommand.Parameters.AddWithValue("?", loValue)
            Next

            ' Open connection
            wloConnection.Open()

            ' Get references
            loReferences = wloCommand.ExecuteReader()

            ' Cycle references
            While (loReferences.Read())
                ' Declare instance of reference
                wloElement = New clsReference()
                ' Each column is tested for DBNull and replaced by 0, empty text or False.
                If IsDBNull(loReferences("idReference")) Then
                    wloElement.Id = 0
                Else
                    wloElement.Id = loReferences("idReference")
                End If
                If IsDBNull(loReferences("idReferenceType")) Then
                    wloElement.ReferenceType.Id = 0
                Else
                    ' Only the Id of ReferenceType is set here; its Load is not called.
                    wloElement.ReferenceType.Id = loReferences("idReferenceType")
                End If
                If IsDBNull(loReferences("ReferenceTitle")) Then
                    wloElement.ReferenceTitle = ""
                Else
                    wloElement.ReferenceTitle = loReferences("ReferenceTitle")
                End If
                If IsDBNull(loReferences("Author")) Then
                    wloElement.Author = ""
                Else
                    wloElement.Author = loReferences("Author")
                End If
                If IsDBNull(loReferences("Publisher")) Then
                    wloElement.Publisher = ""
                Else
                    wloElement.Publisher = loReferences("Publisher")
                End If
                If IsDBNull(loReferences("PublisherDate")) Then
                    wloElement.PublisherDate = ""
                Else
                    wloElement.PublisherDate = loReferences("PublisherDate")
                End If
                If IsDBNull(loReferences("Comment")) Then
                    wloElement.Comment = ""
                Else
                    wloElement.Comment = loReferences("Comment")
                End If
                If IsDBNull(loReferences("OutOfUse")) Then
                    wloElement.OutOfUse = False
                Else
                    wloElement.OutOfUse = loReferences("OutOfUse")
                End If
                ' Add runs the type checks in OnValidate and OnInsert.
                Add(wloElement)
                wloElement = Nothing
            End While
            loReferences.Close()
            loReferences = Nothing

            ' Destroy
            wloCommand.Dispose()
            wloCommand = Nothing

            ' The connection is closed here and released by dropping the reference.
            If wloConnection.State = ConnectionState.Open Then wloConnection.Close()
            wloConnection = Nothing

        Catch ex As Exception
            loReferences = Nothing

            ' Destroy
            wloCommand = Nothing

            If wloConnection IsNot Nothing AndAlso wloConnection.State = ConnectionState.Open Then wloConnection.Close()
            wloConnection = Nothing

            ' The inner exception is kept, so the database error is still reachable through
            ' InnerException.
            Throw New Exception("clsReferencesCol.LoadBy: " & ex.Message.ToString(), ex)
        End Try

    End Sub

    ' Load the references of a list of questions
    ' @param prmidsQuestions list of question ids
    Public Sub LoadByidQuestionList(ByVal prmidsQuestions As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestions.Count = 0 Then Exit Sub

        Dim wloConnection As OleDbConnection = Nothing
        Dim wloCommand As OleDbCommand = Nothing
        Dim loResult As OleDbDataReader = Nothing

        ' Define fixed elements
        Dim wvCondiciones As String = " Q.[idQuestion] In ("

        Dim loElement As clsReference = Nothing
        Dim wvSQLText As String = ""

        Try
            ' Each item is taken as a String and parsed with CLng, so a non-numeric item throws
            ' and only whole numbers reach the SQL. For example, items 3 and 7 build "
            ' Q.[idQuestion] In (3, 7, ".
            For Each liElementId As String In prmidsQuestions
                wvCondiciones &= CLng(liElementId).ToString() & ", "
            Next

            ' Trim removes the outer spaces, giving "Q.[idQuestion] In (3, 7,", and Remove drops
            ' that final comma.
            wvCondiciones = Trim(wvCondiciones).Remove(Len(Trim(wvCondiciones)) - 1)

            ' Completes the list as "Q.[idQuestion] In (3, 7)".
            wvCondiciones &= ")"

            ' wpSelectByQuestionList inner-joins questions, so only references cited by a listed
            ' question are returned, and DISTINCT gives one row per reference.
            wvSQLText = wpSelectByQuestionList
            wvSQLText = String.Format(wvSQLText, wvCondiciones)

            ' Open connection
            wloConnection = New OleDbConnection(clsGeneral.ConnectionString())

            ' Declare instance of command
            wloCommand = New OleDbCommand(wvSQLText, wloConnection)

            ' Open connection
            wloConnection.Open()

            ' Get references
            loResult = wloCommand.ExecuteReader()

            ' Cycle references
            While (loResult.Read())
                ' Declare instance of reference
                loElement = New clsReference()
                loElement.Id = loResult("idReference")
                ' Null columns become 0, empty text or False; ReferenceType gets only its Id.
                loElement.ReferenceType.Id = IIf(IsDBNull(loResult("idReferenceType")), 0, loResult("idReferenceType"))
                loElement.ReferenceTitle = IIf(IsDBNull(loResult("ReferenceTitle")), "", loResult("ReferenceTitle"))
                loElement.Author = IIf(IsDBNull(loResult("Author")), "", loResult("Author"))
                loElement.Publisher = IIf(IsDBNull(loResult("Publisher")), "", loResult("Publisher"))
                loElement.PublisherDate = IIf(IsDBNull(loResult("PublisherDate")), "", loResult("PublisherDate"))
                loElement.Comment = IIf(IsDBNull(loResult("Comment")), "", loResult("Comment"))
                loElement.OutOfUse = IIf(IsDBNull(loResult("OutOfUse")), False, loResult("OutOfUse"))
                Add(loElement)
                loElement = Nothing
            End While
            loResult.Close()
            loResult = Nothing

            ' Destroy
            wloCommand.Dispose()
            wloCommand = Nothing

            If wloConnection.State = ConnectionState.Open Then wloConnection.Close()
            wloConnection = Nothing

        Catch ex As Exception
            If loResult IsNot Nothing Then loResult.Close()
            loResult = Nothing

            ' Destroy
            If wloCommand IsNot Nothing Then wloCommand.Dispose()
            wloCommand = Nothing

            If wloConnection IsNot Nothing AndAlso wloConnection.State = ConnectionState.Open Then wloConnection.Close()
            wloConnection = Nothing

            ' The prefix uses the runtime type name, which for a derived class is that class's
            ' name.
            Throw New Exception(Me.GetType.ToString & ".LoadByidQuestionList: " & ex.Message, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Loads the references whose ReferenceTitle equals the argument exactly, passed as a
    ''' parameter. wpSelectBy has no table aliases, so its conditions use bare column names.
    ''' </summary>
    Public Sub LoadBy2( _
        ByVal prmReferenceTitle As String _
        )
        Dim wodbCommand As OleDbCommand = Nothing
        Dim wodbConnection As OleDbConnection = Nothing
        Dim wodbDataReader As OleDbDataReader = Nothing
        Dim wobjElement As clsReference
        Try
            Dim wvCondiciones As String = " 1 = 1 "
            Dim wvQuery As String = ""

            ' The title goes in as a placeholder rather than as text, so quotes in it need no
            ' escaping.
            wvCondiciones = wvCondiciones + " AND ReferenceTitle = ?"

            wvQuery = wpSelectBy
            wvQuery = String.Format(wvQuery, wvCondiciones)

            wodbConnection = New OleDbConnection(clsGeneral.ConnectionString)
            wodbCommand = New OleDbCommand(wvQuery, wodbConnection)
            wodbCommand.CommandType = CommandType.Text
            ' One placeholder in the SQL and one value here.
            wodbCommand.Parameters.AddWithValue("?", prmReferenceTitle)

            wodbConnection.Open()

            wodbDataReader = wodbCommand.ExecuteReader()

            While wodbDataReader.Read()
                wobjElement = New clsReference

                ' Null columns are replaced by 0, empty text or False, as in the other loaders.
                wobjElement.Id = IIf(IsDBNull(wodbDataReader("idReference")), 0, wodbDataReader("idReference"))
                wobjElement.ReferenceType.Id = IIf(IsDBNull(wodbDataReader("idReferenceType")), 0, wodbDataReader("idReferenceType"))
                wobjElement.ReferenceTitle = IIf(IsDBNull(wodbDataReader("ReferenceTitle")), "", wodbDataReader("ReferenceTitle"))
                wobjElement.Author = IIf(IsDBNull(wodbDataReader("Author")), "", wodbDataReader("Author"))
                wobjElement.Publisher = IIf(IsDBNull(wodbDataReader("Publisher")), "", wodbDataReader("Publisher"))
                wobjElement.PublisherDate = IIf(IsDBNull(wodbDataReader("PublisherDate")), "", wodbDataReader("PublisherDate"))
                wobjElement.Comment = IIf(IsDBNull(wodbDataReader("Comment")), "", wodbDataReader("Comment"))
                wobjElement.OutOfUse = IIf(IsDBNull(wodbDataReader("OutOfUse")), False, wodbDataReader("OutOfUse"))
                Add(wobjElement)

                wobjElement = Nothing
            End While
            wodbDataReader.Close()
            wodbDataReader = Nothing

            wodbCommand.Dispose()
            wodbCommand = Nothing

            ' Close runs only while the connection is still open; Dispose follows in both cases.
            If wodbConnection.State = ConnectionState.Open Then wodbConnection.Close()
            wodbConnection.Dispose()
            wodbConnection = Nothing
        Catch ex As Exception
            If wodbDataReader IsNot Nothing Then wodbDataReader.Close()
            wodbDataReader = Nothing
            If wodbCommand IsNot Nothing Then wodbCommand.Dispose()
            wodbCommand = Nothing
            If wodbConnection IsNot Nothing AndAlso wodbConnection.State = ConnectionState.Open Then wodbConnection.Close()
            If wodbConnection IsNot Nothing Then wodbConnection.Dispose()
            wodbConnection = Nothing

            ' Both overloads use a LoadBy prefix in the message; the original exception stays as
            ' InnerException.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Narrows the title match to one reference type. The UInt32 type id is concatenated as digits
    ''' after the ?, so the single parameter still binds to ReferenceTitle.
    ''' </summary>
    Public Sub LoadBy2( _
        ByVal prmReferenceTitle As String, _
        ByVal prmidReferenceType As UInt32 _
        )
        Dim wodbCommand As OleDbCommand = Nothing
        Dim wodbConnection As OleDbConnection = Nothing
        Dim wodbDataReader As OleDbDataReader = Nothing
        Dim wobjElement As clsReference
        Try
            Dim wvCondiciones As String = " 1 = 1 "
            Dim wvQuery As String = ""

            ' For example, title "A" with type 2 gives " 1 = 1  AND ReferenceTitle = ? AND
            ' idReferenceType = 2", with "A" bound to the ?.
            wvCondiciones = wvCondiciones + " AND ReferenceTitle = ? AND idReferenceType = " & prmidReferenceType

            wvQuery = wpSelectBy
            wvQuery = String.Format(wvQuery, wvCondiciones)

            wodbConnection = New OleDbConnection(clsGeneral.ConnectionString)
            wodbCommand = New OleDbCommand(wvQuery, wodbConnection)
            wodbCommand.CommandType = CommandType.Text
            ' This one value fills the only placeholder, the title.
            wodbCommand.Parameters.AddWithValue("?", prmReferenceTitle)

            wodbConnection.Open()

            wodbDataReader = wodbCommand.ExecuteReader()

            While wodbDataReader.Read()
                wobjElement = New clsReference

                wobjElement.Id = IIf(IsDBNull(wodbDataReader("idReference")), 0, wodbDataReader("idReference"))
                ' Only the type Id is set; ReferenceType.Load is not called.
                wobjElement.ReferenceType.Id = IIf(IsDBNull(wodbDataReader("idReferenceType")), 0, wodbDataReader("idReferenceType"))
                wobjElement.ReferenceTitle = IIf(IsDBNull(wodbDataReader("ReferenceTitle")), "", wodbDataReader("ReferenceTitle"))
                wobjElement.Author = IIf(IsDBNull(wodbDataReader("Author")), "", wodbDataReader("Author"))
                wobjElement.Publisher = IIf(IsDBNull(wodbDataReader("Publisher")), "", wodbDataReader("Publisher"))
                wobjElement.PublisherDate = IIf(IsDBNull(wodbDataReader("PublisherDate")), "", wodbDataReader("PublisherDate"))
                wobjElement.Comment = IIf(IsDBNull(wodbDataReader("Comment")), "", wodbDataReader("Comment"))
                wobjElement.OutOfUse = IIf(IsDBNull(wodbDataReader("OutOfUse")), False, wodbDataReader("OutOfUse"))
                ' Add applies the OnValidate and OnInsert type checks.
                Add(wobjElement)

                wobjElement = Nothing
            End While
            wodbDataReader.Close()
            wodbDataReader = Nothing

            wodbCommand.Dispose()
            wodbCommand = Nothing

            If wodbConnection.State = ConnectionState.Open Then wodbConnection.Close()
            wodbConnection.Dispose()
            wodbConnection = Nothing
        Catch ex As Exception
            If wodbDataReader IsNot Nothing Then wodbDataReader.Close()
            wodbDataReader = Nothing
            If wodbCommand IsNot Nothing Then wodbCommand.Dispose()
            wodbCommand = Nothing
            If wodbConnection IsNot Nothing AndAlso wodbConnection.State = ConnectionState.Open Then wodbConnection.Close()
            If wodbConnection IsNot Nothing Then wodbConnection.Dispose()
            wodbConnection = Nothing

            ' The wrapped exception keeps the original error as InnerException.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

End Class
