' Builds, for one class, the list of evaluation categories tied to column numbers, as
' clsEvaluationCategoryColumnOrder objects in a CollectionBase. Load(IdClass) puts the id into one
' query joining tblClass_EvaluationCategory with tblClass_Student and tblColumnOrder. It reads
' each row into a new object, appends it, and then closes the reader, command and connection. The
' typed members pass through to the inner List, whose hooks accept only objects whose exact
' runtime type is clsEvaluationCategoryColumnOrder.
Imports System.Data
Imports System.Data.OleDb
Imports GarneTo.clsGeneral

Public Class clsEvaluationCategoryColumnOrderCol
    Inherits CollectionBase

#Region "Propiedades"

#End Region

    ''' <summary>
    ''' Inner joins: a category appears only if tblClass_Student has a row with the same idClass,
    ''' idEvaluationCategory and idClass_EvaluationCategory, and tblColumnOrder has that row's TAG
    ''' for the class. DISTINCT over all seven fields collapses repeated matches, while rows
    ''' differing in ColumnNumber or TAG both remain. TAG comes from tblClass_Student. Rows are
    ''' sorted by ColumnNumber ascending, e.g. columns 1, 2, 5 for WHERE EC.[idClass] = 7.
    ''' </summary>
    Private wpSelectEvaluationCategoryColumnOrders As String = " SELECT " & _
                                                              "    Distinct EC.[idClass] " & _
                                                              " , " & _
                                                              "       EC.[idEvaluationCategory] " & _
                                                              " , " & _
                                                              "       EC.[Number] " & _
                                                              " , " & _
                                                              "       EC.[Weight] " & _
                                                              " , " & _
                                                              "       EC.[Process] " & _
                                                              " , " & _
                                                              "       CO.[ColumnNumber] " & _
                                                              " , " & _
                                                              "       CS.[TAG] " & _
                                                              " FROM " & _
                                                              "              tblClass_EvaluationCategory As EC " & _
                                                              " INNER JOIN " & _
                                                              "         ( tblClass_Student As CS " & _
                                                              "                     INNER JOIN tblColumnOrder As CO " & _
                                                              "                     ON " & _
                                                              "                        CS.[TAG] = CO.[TAG] AND CS.[idClass] = CO.[idClass] )" & _
                                                              " ON " & _
                                                              "                  EC.[idEvaluationCategory] = CS.[idEvaluationCategory] AND EC.[idClass] = CS.[idClass] AND EC.[idClass_EvaluationCategory] = CS.[idClass_EvaluationCategory] " & _
                                                              " WHERE " & _
                                                              "              EC.[idClass]  = {0} " & _
                                                              "  " & _
                                                              " ORDER BY " & _
                                                              "           CO.[ColumnNumber] ASC "

    ''' <summary>
    ''' An index outside 0 to Count-1 throws from CollectionBase. Setting runs OnValidate and OnSet
    ''' first.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsEvaluationCategoryColumnOrder
        Get
            Return CType(List(index), clsEvaluationCategoryColumnOrder)
        End Get
        Set(ByVal value As clsEvaluationCategoryColumnOrder)
            List(index) = value
        End Set
    End Property

#Region "Funciones de CollectionBase"

    Public Function Add(ByVal value As clsEvaluationCategoryColumnOrder) As Integer
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsEvaluationCategoryColumnOrder) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsEvaluationCategoryColumnOrder)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsEvaluationCategoryColumnOrder) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Exact runtime type check, so subclasses are rejected. A Nothing value fails at GetType.
        If Not value.GetType() Is _
            System.Type.GetType("GarneTo.clsEvaluationCategoryColumnOrder") Then
            Throw New ArgumentException _
                ("Value must be of type clsEvaluationCategoryColumnOrder.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is _
           System.Type.GetType("GarneTo.clsEvaluationCategoryColumnOrder") Then
            Throw New ArgumentException _
                ("Value must be of type clsEvaluationCategoryColumnOrder.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, _
     ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType() Is _
         System.Type.GetType("GarneTo.clsEvaluationCategoryColumnOrder") Then
            Throw New ArgumentException _
                ("newValue must be of type clsEvaluationCategoryColumnOrder.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is _
           System.Type.GetType("GarneTo.clsEvaluationCategoryColumnOrder") Then
            Throw New ArgumentException _
                ("value must be of type clsEvaluationCategoryColumnOrder.")
        End If
    End Sub

#End Region

#Region "Funciones"

    ''' <summary>
    ''' Appends to whatever the collection already holds, so clear it before loading the same or
    ''' another class again. With no matching rows, the collection is left as it was.
    ''' </summary>
    Public Sub Load(ByVal IdClass As UInteger)
        ' Starting at Nothing lets the Catch block tell whether ExecuteReader ever returned a
        ' reader.
        Dim connection As OleDbConnection = Nothing
        Dim cmd As OleDbCommand = Nothing
        Dim drResults As OleDbDataReader = Nothing
        Dim sql As String = Me.wpSelectEvaluationCategoryColumnOrders
        ' {0} is the only placeholder. IdClass is unsigned, so its text is plain digits.
        sql = String.Format(sql, IdClass)
        connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand(sql, connection)
        Dim tEvaluationCategoryColumnOrder As clsEvaluationCategoryColumnOrder
        Try
            connection.Open()

            cmd.CommandType = CommandType.Text

            drResults = cmd.ExecuteReader
            With drResults
                Do While .Read
                    tEvaluationCategoryColumnOrder = New clsEvaluationCategoryColumnOrder
                    'Campos nucleares
                    tEvaluationCategoryColumnOrder.idClass = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                    tEvaluationCategoryColumnOrder.idEvaluationCategory = IIf(IsDBNull(.Item("idEvaluationCategory")), 0, .Item("idEvaluationCategory"))
                    tEvaluationCategoryColumnOrder.Number = IIf(IsDBNull(.Item("Number")), 0, .Item("Number"))
                    ' Weight is Double, and Process and ColumnNumber are Int16. The Object from
                    ' IIf is converted implicitly, so a stored value outside the Int16 range
                    ' throws and is reported wrapped.
                    tEvaluationCategoryColumnOrder.Weight = IIf(IsDBNull(.Item("Weight")), 0, .Item("Weight"))
                    tEvaluationCategoryColumnOrder.Process = IIf(IsDBNull(.Item("Process")), 0, .Item("Process"))
                    tEvaluationCategoryColumnOrder.ColumnNumber = IIf(IsDBNull(.Item("ColumnNumber")), 0, .Item("ColumnNumber"))
                    tEvaluationCategoryColumnOrder.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                    'la agrega a la coleccion
                    Me.Add(tEvaluationCategoryColumnOrder)
                    tEvaluationCategoryColumnOrder = Nothing
                Loop
                'Termina la asignacion de los datos
            End With
            tEvaluationCategoryColumnOrder = Nothing
            sql = Nothing
            ' The reader is closed before its command and connection are disposed.
            drResults.Close()
            drResults = Nothing
            cmd.Dispose()
            cmd = Nothing
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            connection.Dispose()
            connection = Nothing
        Catch ex As Exception
            tEvaluationCategoryColumnOrder = Nothing
            sql = Nothing
            ' Open or ExecuteReader can fail before drResults is assigned, leaving it Nothing.
            If drResults IsNot Nothing Then
                drResults.Close()
            End If
            drResults = Nothing
            cmd.Dispose()
            cmd = Nothing
            If connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            connection.Dispose()
            connection = Nothing
            ' Objects added before the failing row stay in the collection.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

#End Region

End Class
