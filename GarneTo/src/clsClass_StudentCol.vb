' Loads rows that link classes, students and evaluation categories from an OLE DB database into a
' typed list of clsClass_Student items, and can also list the distinct TAG values of one class.
' Callers first set the filter values through the write-only properties, then call one of the four
' load methods. Each load method opens its own connection, reads every row into a new item and
' appends it with Add. The list is never cleared, so a second load adds its rows after those
' already held.
Imports System.Data.OleDb
Public Class clsClass_StudentCol
    Inherits CollectionBase

    ''' <summary>
    ''' Unfiltered query for Load: it joins each class-student row to its student so the student's
    ''' OutOfUse flag comes back with it, and DISTINCT folds identical result rows into one.
    ''' </summary>
    Private wpSelectCMD As String = " SELECT DISTINCT CS.[idClass_EvaluationCategory] " & _
                                    " , " & _
                                    "     CS.[idClass] " & _
                                    " , " & _
                                    "     CS.[idStudent] " & _
                                    " , " & _
                                    "     CS.[idEvaluationCategory] " & _
                                    " , " & _
                                    "     CS.[TAG] " & _
                                    " , " & _
                                    "     CS.[Weight] " & _
                                    " , " & _
                                    "      S.[OutOfUse] " & _
                                    " FROM   tblClass_Student As CS " & _
                                    " INNER JOIN tblStudent As S " & _
                                    " ON    S.[idStudent] = CS.[idStudent] "
    ''' <summary>
    ''' Same column list as wpSelectCMD, with a {0} slot that LoadBy fills with its WHERE text
    ''' through String.Format.
    ''' </summary>
    Private wpSelectByCMD As String = " SELECT DISTINCT CS.[idClass_EvaluationCategory] " & _
                                    " , " & _
                                    "     CS.[idClass] " & _
                                    " , " & _
                                    "     CS.[idStudent] " & _
                                    " , " & _
                                    "     CS.[idEvaluationCategory] " & _
                                    " , " & _
                                    "     CS.[TAG] " & _
                                    " , " & _
                                    "     CS.[Weight] " & _
                                    " , " & _
                                    "      S.[OutOfUse] " & _
                                    " FROM   tblClass_Student As CS " & _
                                    " INNER JOIN tblStudent As S " & _
                                    " ON    S.[idStudent] = CS.[idStudent] " & _
                                    " WHERE  {0} "
    ''' <summary>
    ''' {0} receives the class id from LoadDistinctClass, giving each TAG used in that class once.
    ''' </summary>
    Private wpSelectDistinctClass As String = " SELECT DISTINCT [TAG] " & _
                                           " FROM   tblClass_Student " & _
                                           " WHERE  [idClass] = {0} "
    ''' <summary>
    ''' Counts a TAG only when its class-student row matches a tblClass_EvaluationCategory row on
    ''' all three keys and that row has Process = 1.
    ''' </summary>
    Private wpSelectDistinctClass2 As String = " SELECT     DISTINCT CS.[TAG] " & _
                                               " FROM       tblClass_Student As CS " & _
                                               " INNER JOIN tblClass_EvaluationCategory As C_EC " & _
                                               " ON         CS.[idClass_EvaluationCategory] = C_EC.[idClass_EvaluationCategory] " & _
                                               " AND        CS.[idClass] = C_EC.[idClass] " & _
                                               " AND        CS.[idEvaluationCategory] = C_EC.[idEvaluationCategory] " & _
                                               " WHERE      CS.[idClass] = {0} " & _
                                               " AND        C_EC.[Process] = 1 "

    ''' <summary>
    ''' Resets every filter value, so a filter that is switched on in LoadBy without its property
    ''' being set compares against 0 or an empty TAG.
    ''' </summary>
    Sub New()
        wpIdClass_EvaluationCategory = 0
        wpIdClass = 0
        wpIdStudent = 0
        wpIdEvaluationCategory = 0
        wpTAG = ""
        wpWeightDOWN = 0
        wpWeightUP = 0
    End Sub

    ''' <summary>
    ''' Filter values below are kept between calls and read only by the load methods; the matching
    ''' properties can set them but not read them back.
    ''' </summary>
    Private wpIdClass_EvaluationCategory As UInt32
    Private wpIdClass As UInt32
    Private wpIdStudent As UInt32
    Private wpIdEvaluationCategory As UInt32
    Private wpTAG As String
    ''' <summary>
    ''' Lower and upper bounds for the inclusive Weight BETWEEN filter in LoadBy.
    ''' </summary>
    Private wpWeightDOWN As Double
    Private wpWeightUP As Double
#Region "Property IdClass_EvaluationCategory"
    '''<summary>
    ''' R: UInt32
    '''</summary>
    Public WriteOnly Property IdClass_EvaluationCategory() As UInt32
        Set(ByVal Value As UInt32)
            wpIdClass_EvaluationCategory = Value
        End Set
    End Property

#End Region
#Region "Property idClass"
    '''<summary>
    ''' R: UInt32
    '''</summary>
    Public WriteOnly Property IdClass() As UInt32
        Set(ByVal Value As UInt32)
            wpIdClass = Value
        End Set
    End Property

#End Region
#Region "Property idStudent"
    '''<summary>
    ''' R: UInt32
    '''</summary>
    Public WriteOnly Property IdStudent() As UInt32
        Set(ByVal Value As UInt32)
            wpIdStudent = Value
        End Set
    End Property

#End Region
#Region "Property idEvaluationCategory"
    '''<summary>
    ''' R: UInt32
    '''</summary>
    Public WriteOnly Property IdEvaluationCategory() As UInt32
        Set(ByVal Value As UInt32)
            wpIdEvaluationCategory = Value
        End Set
    End Property

#End Region
#Region "Property TAG"
    '''<summary>
    ''' R: String
    '''</summary>
    Public WriteOnly Property TAG() As String
        Set(ByVal Value As String)
            wpTAG = Value
        End Set
    End Property

#End Region
#Region "Property Weight"
    '''<summary>
    ''' R: Double
    '''</summary>
    Public WriteOnly Property WeightDOWN() As Double
        Set(ByVal Value As Double)
            wpWeightDOWN = Value
        End Set
    End Property
    '''<summary>
    ''' R: Double
    '''</summary>
    Public WriteOnly Property WeightUP() As Double
        Set(ByVal Value As Double)
            wpWeightUP = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Typed access to the base list: Get casts the stored Object back to clsClass_Student, and Set
    ''' passes through OnValidate and OnSet before the slot is replaced.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsClass_Student
        Get
            Return CType(List(index), clsClass_Student)
        End Get

        Set(ByVal value As clsClass_Student)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the index at which the item was stored. CollectionBase runs OnValidate and OnInsert
    ''' first, so an item of the wrong type is rejected before it is added.
    ''' </summary>
    Public Function Add(ByVal value As clsClass_Student) As Integer
        Return (List.Add(value))
    End Function

    ''' <summary>
    ''' Uses the list's own equality, so it returns -1 unless this same item, or one equal to it, is
    ''' present.
    ''' </summary>
    Public Function indexof(ByVal value As clsClass_Student) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsClass_Student)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsClass_Student) As Boolean
        Return (List.Contains(Value))
    End Function

    ''' <summary>
    ''' The type check needs an exact match with GarneTo.clsClass_Student, so an instance of a
    ''' derived class is rejected. A Nothing value fails on GetType with a NullReferenceException
    ''' rather than the ArgumentException.
    ''' </summary>
    Protected Overloads Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
        If Not value.GetType() Is Type.GetType("GarneTo.clsClass_Student") Then
            Throw New ArgumentException("Value must be of type clsClass_Student.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Same exact-type check, run before an item is taken out of the list.
    ''' </summary>
    Protected Overloads Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
        If Not value.GetType() Is Type.GetType("GarneTo.clsClass_Student") Then
            Throw New ArgumentException("Value must be of type clsClass_Student.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Only the incoming value is checked; the value being replaced is not looked at.
    ''' </summary>
    Protected Overloads Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
        If Not newValue.GetType() Is Type.GetType("GarneTo.clsClass_Student") Then
            Throw New ArgumentException("newValue must be of type clsClass_Student.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before OnInsert, OnRemove and OnSet, so each item passes the same
    ''' test twice on its way in or out.
    ''' </summary>
    Protected Overloads Overrides Sub OnValidate(ByVal value As [Object])
        If Not value.GetType() Is Type.GetType("GarneTo.clsClass_Student") Then
            Throw New ArgumentException("value must be of type clsClass_Student.")
        End If
    End Sub

    ''' <summary>
    ''' Appends every class-student row in the table, with no filter, to the list.
    ''' </summary>
    Public Sub Load()
        Dim _CMD As String = ""
        _CMD = wpSelectCMD

        Dim _Connection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim _Command As New OleDbCommand(_CMD, _Connection)
        Dim _DR As OleDbDataReader
        Try
            _Connection.Open()
            _Command.CommandType = CommandType.Text
            _DR = _Command.ExecuteReader()
            With _DR
                Dim _Item As clsClass_Student
                While .Read
                    _Item = New clsClass_Student
                    ' IIf evaluates both branches, but reading a DBNull column does not throw, so
                    ' NULL columns become 0, False or an empty string before the late-bound
                    ' conversion to each property's type.
                    _Item.Class_EvaluationCategory.Id = IIf(IsDBNull(.Item("idClass_EvaluationCategory")), 0, .Item("idClass_EvaluationCategory"))
                    _Item._Class.Id = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                    _Item.Student.Id = IIf(IsDBNull(.Item("IdStudent")), 0, .Item("IdStudent"))
                    _Item.Student.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    _Item.EvaluationCategory.Id = IIf(IsDBNull(.Item("IdEvaluationCategory")), 0, .Item("IdEvaluationCategory"))
                    _Item.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                    _Item.Weight = IIf(IsDBNull(.Item("Weight")), 0, .Item("Weight"))
                    ' Add runs the type checks, so every row read also passes through OnValidate
                    ' and OnInsert.
                    Me.Add(_Item)
                    _Item = Nothing
                End While
                ' The reader must be closed before the connection is closed.
                .Close()
            End With
            _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
        Catch ex As Exception
            _DR = Nothing
            _Command.Dispose()
            If _Connection.State = ConnectionState.Open Then _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each True flag adds one condition that uses the matching filter value. With no flags set,
    ''' the WHERE clause is " 1 = 1 " alone, and the method returns the same rows as Load.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _Class_EvaluationCategory As Boolean = False, Optional ByVal _Class As Boolean = False, Optional ByVal _Sudent As Boolean = False, Optional ByVal _EvaluationCategory As Boolean = False, Optional ByVal _TAG As Boolean = False, Optional ByVal _Category As Boolean = False)
        Dim _CMD As String = ""
        ' The always-true opening lets every optional condition start with AND, whichever
        ' conditions are chosen.
        Dim _WHERE As String = " 1 = 1 "
        ' Numeric ids are written straight into the SQL text. For example, IdClass = 7 with _Class
        ' set gives " 1 = 1 AND CS.[idClass] = 7 ".
        If _Class_EvaluationCategory Then _WHERE &= " AND CS.[idClass_EvaluationCategory] = " & wpIdClass_EvaluationCategory
        If _Class Then _WHERE &= " AND CS.[idClass] = " & wpIdClass
        If _Sudent Then _WHERE &= " AND CS.[idStudent] = " & wpIdStudent
        If _EvaluationCategory Then _WHERE &= " AND CS.[idEvaluationCategory] = " & wpIdEvaluationCategory
        ' TAG and Weight use positional ? placeholders instead of text, so their values go in as
        ' parameters further down.
        If _TAG Then _WHERE &= " AND CS.[TAG] = ?"
        If _Category Then _WHERE &= " AND CS.[Weight] BETWEEN ? AND ?"
        _CMD = wpSelectByCMD
        ' Puts the built condition into the {0} slot of wpSelectByCMD.
        _CMD = String.Format(_CMD, _WHERE)

        Dim _Connection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim _Command As New OleDbCommand(_CMD, _Connection)
        ' OLE DB binds parameters by position and ignores their names, so they must be added in
        ' the order their ? marks appear in the text: TAG, then WeightDOWN, then WeightUP.
        If _TAG Then _Command.Parameters.AddWithValue("@TAG", wpTAG)
        ' With _TAG and _Category both set, for example, the text ends "CS.[TAG] = ? AND
        ' CS.[Weight] BETWEEN ? AND ?", and these three values fill the marks left to right.
        If _Category Then
            _Command.Parameters.AddWithValue("@WeightDOWN", wpWeightDOWN)
            _Command.Parameters.AddWithValue("@WeightUP", wpWeightUP)
        End If
        Dim _DR As OleDbDataReader
        Try
            _Connection.Open()
            _Command.CommandType = CommandType.Text
            _DR = _Command.ExecuteReader()
            With _DR
                Dim _Item As clsClass_Student
                While .Read
                    _Item = New clsClass_Student
                    ' Each row is mapped the same way as in Load, so NULL columns become 0, False
                    ' or an empty string.
                    _Item.Class_EvaluationCategory.Id = IIf(IsDBNull(.Item("idClass_EvaluationCategory")), 0, .Item("idClass_EvaluationCategory"))
                    _Item._Class.Id = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                    _Item.Student.Id = IIf(IsDBNull(.Item("IdStudent")), 0, .Item("IdStudent"))
                    _Item.Student.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    _Item.EvaluationCategory.Id = IIf(IsDBNull(.Item("IdEvaluationCategory")), 0, .Item("IdEvaluationCategory"))
                    _Item.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                    _Item.Weight = IIf(IsDBNull(.Item("Weight")), 0, .Item("Weight"))
                    Me.Add(_Item)
                    _Item = Nothing
                End While
                .Close()
            End With
            _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
        Catch ex As Exception
            _DR = Nothing
            _Command.Dispose()
            If _Connection.State = ConnectionState.Open Then _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one item per distinct TAG of the class held in IdClass. Only TAG is filled; every
    ''' other member keeps whatever value a new clsClass_Student starts with.
    ''' </summary>
    Public Sub LoadDistinctClass()
        Dim _CMD As String = ""
        _CMD = wpSelectDistinctClass
        ' The UInt32 class id is formatted as plain digits into the query text.
        _CMD = String.Format(_CMD, wpIdClass.ToString)

        Dim _Connection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim _Command As New OleDbCommand(_CMD, _Connection)
        Dim _DR As OleDbDataReader
        Try
            _Connection.Open()
            _Command.CommandType = CommandType.Text
            _DR = _Command.ExecuteReader()
            With _DR
                Dim _Item As clsClass_Student
                While .Read
                    _Item = New clsClass_Student
                    ' A NULL TAG is stored as an empty string.
                    _Item.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                    Me.Add(_Item)
                    _Item = Nothing
                End While
                .Close()
            End With
            _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
        Catch ex As Exception
            _DR = Nothing
            _Command.Dispose()
            If _Connection.State = ConnectionState.Open Then _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
            ' The message uses the ".Load: " prefix here too.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Like LoadDistinctClass, but a TAG is kept only if it belongs to an evaluation category that
    ''' is marked Process = 1 for this class.
    ''' </summary>
    Public Sub LoadDistinctClass2()
        Dim _CMD As String = ""
        _CMD = wpSelectDistinctClass2
        _CMD = String.Format(_CMD, wpIdClass.ToString)

        Dim _Connection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim _Command As New OleDbCommand(_CMD, _Connection)
        Dim _DR As OleDbDataReader
        Try
            _Connection.Open()
            _Command.CommandType = CommandType.Text
            _DR = _Command.ExecuteReader()
            With _DR
                Dim _Item As clsClass_Student
                While .Read
                    _Item = New clsClass_Student
                    ' As in LoadDistinctClass, only TAG is set on each item, and a NULL TAG
                    ' becomes an empty string.
                    _Item.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                    Me.Add(_Item)
                    _Item = Nothing
                End While
                .Close()
            End With
            _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
        Catch ex As Exception
            _DR = Nothing
            _Command.Dispose()
            If _Connection.State = ConnectionState.Open Then _Connection.Close()
            _Connection.Dispose()
            _Connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub
End Class
