' Keeps an in-memory list of clsClass objects read from tblClass through OLE DB, and can delete
' one class together with its dependent rows. Load, LoadAll and LoadOutOfUse run the same
' unfiltered select and differ only in which rows they keep by the OutOfUse flag. LoadBy and
' LoadOutOfUseBy build a WHERE clause from criteria stored earlier through the write-only
' properties, and Boolean arguments pick which criteria apply. No loader clears the list, so
' calling two loaders on one instance keeps both result sets. Each database method opens and
' closes its own connection from clsGeneral.ConnectionString, and RollBack runs its deletes inside
' a single transaction.
Imports System.Data.OleDb

''' <summary>
''' Typed collection on CollectionBase: the public members forward to the inner List, and the
''' overridden hooks reject any item whose runtime type is not exactly GarneTo.clsClass.
''' </summary>
Public Class clsClassesCol
    Inherits CollectionBase

#Region " Working Properties "
    ''' <summary>
    ''' Filter values that only LoadBy and LoadOutOfUseBy read; they keep the constructor defaults
    ''' until set through the write-only properties below.
    ''' </summary>
    Private wpIdClass As UInteger
    Private wpIdSubject As UInteger
    Private wpIdSchool As UInteger
    Private wpIdInstructor As UInteger
    Private wpClassName As String
    ''' <summary>
    ''' The First/Second start dates are the lower and upper bounds of a BETWEEN on StartDate, and
    ''' the end-date pair does the same for EndDate.
    ''' </summary>
    Private wpFirst_StartDate As Date
    Private wpSecond_StartDate As Date
    Private wpFirst_EndDate As Date
    Private wpSecond_EndDate As Date
    Private wpLocation As String
#End Region

#Region "SQL Queries"
    ''' <summary>
    ''' Reads every tblClass row with no WHERE; the split between in-use and out-of-use rows is made
    ''' in code by the loaders that share this query.
    ''' </summary>
    Dim wpSelectQry As String = " SELECT [idClass] " & _
                                " ,      [idSubject] " & _
                                " ,      [idSchool] " & _
                                " ,      [idInstructor] " & _
                                " ,      [ClassName] " & _
                                " ,      [StartDate] " & _
                                " ,      [EndDate] " & _
                                " ,      [Location] " & _
                                " ,      [OutOfUse] " & _
                                " FROM   tblClass "

    ''' <summary>
    ''' {0} is filled by String.Format with a WHERE body that starts with the OutOfUse test, so the
    ''' clause is never empty even when no other criterion is chosen.
    ''' </summary>
    Dim wpSelectByQry As String = " SELECT [idClass] " & _
                            " ,      [idSubject] " & _
                            " ,      [idSchool] " & _
                            " ,      [idInstructor] " & _
                            " ,      [ClassName] " & _
                            " ,      [StartDate] " & _
                            " ,      [EndDate] " & _
                            " ,      [Location] " & _
                            " ,      [OutOfUse] " & _
                            " FROM   tblClass " & _
                            " WHERE  {0} "
    ''' <summary>
    ''' Delete templates whose {0} takes the class id through String.Format; RollBack runs the
    ''' tblClass delete last, after the three child-table deletes.
    ''' </summary>
    Dim wpRollBackClass As String = " DELETE FROM tblClass WHERE [idClass] = {0} "

    Dim wpRollBackClass_EvaluationCategory As String = " DELETE FROM tblClass_EvaluationCategory WHERE [idClass] = {0} "
    Dim wpRollBackClass_Student As String = " DELETE FROM tblClass_Student WHERE [idClass] = {0} "

    Dim wpRollBackColumnOrder As String = " DELETE FROM tblColumnOrder WHERE [idclass] = {0} "
#End Region

#Region " Properties "
    ''' <summary>
    ''' Setters only store a criterion; nothing reaches the database until a LoadBy call passes the
    ''' matching flag as True.
    ''' </summary>
    Public WriteOnly Property IdClass() As UInteger
        Set(ByVal value As UInteger)
            wpIdClass = value
        End Set
    End Property
    Public WriteOnly Property IdSubject() As UInteger
        Set(ByVal value As UInteger)
            wpIdSubject = value
        End Set
    End Property
    Public WriteOnly Property IdSchool() As UInteger
        Set(ByVal value As UInteger)
            wpIdSchool = value
        End Set
    End Property
    Public WriteOnly Property IdInstructor() As UInteger
        Set(ByVal value As UInteger)
            wpIdInstructor = value
        End Set
    End Property

    Public WriteOnly Property ClassName() As String
        Set(ByVal value As String)
            wpClassName = value
        End Set
    End Property

    Public WriteOnly Property First_StartDate() As Date
        Set(ByVal value As Date)
            wpFirst_StartDate = value
        End Set
    End Property

    Public WriteOnly Property Second_StartDate() As Date
        Set(ByVal value As Date)
            wpSecond_StartDate = value
        End Set
    End Property

    Public WriteOnly Property First_EndDate() As Date
        Set(ByVal value As Date)
            wpFirst_EndDate = value
        End Set
    End Property

    Public WriteOnly Property Second_EndDate() As Date
        Set(ByVal value As Date)
            wpSecond_EndDate = value
        End Set
    End Property

    Public WriteOnly Property Location() As String
        Set(ByVal value As String)
            wpLocation = value
        End Set
    End Property

#End Region
#Region "Indexer"
    ''' <summary>
    ''' DirectCast turns the stored Object back into clsClass; an index outside 0 to Count - 1
    ''' throws from the inner list.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsClass
        Get
            Return DirectCast(List(index), clsClass)
        End Get
        Set(ByVal value As clsClass)
            List(index) = value
        End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Returns the zero-based position of the new item; OnValidate and OnInsert run before it is
    ''' stored, so a wrong type never enters the list.
    ''' </summary>
    Public Function Add(ByVal value As clsClass) As Integer
        Return (List.Add(value))
    End Function
    Public Function indexof(ByVal value As clsClass) As Integer
        Return (List.IndexOf(value))
    End Function
    Public Sub Remove(ByVal value As clsClass)
        List.Remove(value)
    End Sub
    Public Function Contains(ByVal Value As clsClass) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, _
      ByVal value As Object)
        ' Compares exact runtime types, so a subclass of clsClass is rejected too, and a Nothing
        ' value fails at GetType with a NullReferenceException instead of this ArgumentException.
        If value.GetType() IsNot System.Type.GetType("GarneTo.clsClass") Then
            Throw New ArgumentException("Value must be of type clsClass.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Checked before the item is taken out, so a failed check leaves the list unchanged.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, _
     ByVal value As Object)
        If value.GetType() IsNot System.Type.GetType("GarneTo.clsClass") Then
            Throw New ArgumentException("Value must be of type clsClass.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Only the incoming value is checked; the item being replaced is not examined.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, _
      ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType() IsNot System.Type.GetType("GarneTo.clsClass") Then
            Throw New ArgumentException("newValue must be of type clsClass.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before OnInsert, OnSet and OnRemove, so for a wrong type this
    ''' check is the one that normally throws first.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType() IsNot System.Type.GetType("GarneTo.clsClass") Then
            Throw New ArgumentException("value must be of type clsClass.")
        End If
    End Sub

#End Region
#Region "Constructors"
    ''' <summary>
    ''' These defaults are what a filter uses when its flag is enabled without setting the property
    ''' first: for example LoadBy(_idSchool:=True) with no IdSchool set filters on [idSchool] = 0.
    ''' The date strings are converted to Date implicitly.
    ''' </summary>
    Public Sub New()
        wpIdClass = 0
        wpIdSubject = 0
        wpIdSchool = 0
        wpIdInstructor = 0
        wpClassName = ""
        wpFirst_StartDate = "1900-01-01"
        wpSecond_StartDate = "1900-01-01"
        wpFirst_EndDate = "1900-01-01"
        wpSecond_EndDate = "1900-01-01"
        wpLocation = ""

    End Sub
#End Region
#Region "Load Methods"
    ''' <summary>
    ''' Appends only rows whose OutOfUse is False; the filter is applied after reading, so every row
    ''' of tblClass is still fetched.
    ''' </summary>
    Public Sub Load()

        Dim lc_Qry As String = ""
        Dim lc_Con As OleDbConnection
        Dim lc_Cmd As OleDbCommand
        Dim lc_Dr As OleDbDataReader
        Dim lc_Class As clsClass

        'Define the query to be used
        lc_Qry = wpSelectQry


        'Create a new instance of the Connection and Command objects
        lc_Con = New OleDbConnection(clsGeneral.ConnectionString)
        ' Connection and command are created before the Try so the Catch block can dispose them
        ' whatever step fails.
        lc_Cmd = New OleDbCommand(lc_Qry, lc_Con)
        lc_Cmd.CommandType = CommandType.Text

        Try

            'Open connection 
            lc_Con.Open()

            'Execute Query
            lc_Dr = lc_Cmd.ExecuteReader()

            'load the data reader into the collection
            With lc_Dr

                ' Read returns False after the last row, so an empty table leaves the collection
                ' unchanged.
                Do While .Read = True

                    'create a instance of the class to place the data
                    lc_Class = New clsClass

                    'Copy the items
                    lc_Class.Id = CType(.Item("idClass"), UInteger)
                    ' IIf evaluates both branches, so the column is read even when null; DBNull
                    ' becomes 0 before the UInteger conversion, and a negative stored id would
                    ' make CType throw an OverflowException that the Catch rewraps.
                    lc_Class.Subject.Id = CType(IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject")), UInteger)
                    lc_Class.School.Id = CType(IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool")), UInteger)
                    lc_Class.Instructor.Id = CType(IIf(IsDBNull(.Item("idInstructor")), 0, .Item("idInstructor")), UInteger)
                    lc_Class.ClassName = CType(IIf(IsDBNull(.Item("ClassName")), "", .Item("ClassName")), String)
                    ' A null date falls back to the string 01/01/1900, which CType parses with the
                    ' current culture's date settings.
                    lc_Class.StartDate = CType(IIf(IsDBNull(.Item("StartDate")), "01/01/1900", .Item("StartDate")), Date)
                    lc_Class.EndDate = CType(IIf(IsDBNull(.Item("EndDate")), "01/01/1900", .Item("EndDate")), Date)
                    lc_Class.Location = CType(IIf(IsDBNull(.Item("Location")), "", .Item("Location")), String)
                    ' Read without a DBNull check, so a null OutOfUse makes the conversion throw
                    ' and ends the whole load through the Catch.
                    lc_Class.OutOfUse = CType(.Item("OutOfUse"), Boolean)

                    ' Example: three rows with OutOfUse False, True, False add two items, at
                    ' positions Count and Count + 1 of the existing list.
                    If Not lc_Class.OutOfUse Then
                        Add(lc_Class)
                    End If

                    lc_Class = Nothing

                Loop

            End With
            'Close connection and cleanup
            lc_Dr = Nothing
            ' The reader is released along with the command and connection; the collection keeps
            ' only the clsClass objects built from it.
            lc_Cmd.Dispose()
            lc_Con.Close()
            lc_Con.Dispose()
            lc_Con = Nothing

        Catch e As Exception

            'Cleanup
            lc_Cmd.Dispose()
            If lc_Con.State = ConnectionState.Open Then lc_Con.Close()
            lc_Con.Dispose()
            lc_Con = Nothing
            ' The caught exception becomes InnerException, and the message gets a class and method
            ' prefix so the caller can tell where it came from.
            Throw New Exception("clsClassesCol.Load: " & e.Message.ToString, e)

        End Try

    End Sub
    ''' <summary>
    ''' Same read as Load, but every row is appended; callers tell the two kinds apart through each
    ''' item's OutOfUse value.
    ''' </summary>
    Public Sub LoadAll()

        Dim lc_Qry As String = ""
        Dim lc_Con As OleDbConnection
        Dim lc_Cmd As OleDbCommand
        Dim lc_Dr As OleDbDataReader
        Dim lc_Class As clsClass

        'Define the query to be used
        lc_Qry = wpSelectQry


        'Create a new instance of the Connection and Command objects
        lc_Con = New OleDbConnection(clsGeneral.ConnectionString)
        ' Created before the Try for the same reason as in Load: the Catch disposes both objects.
        lc_Cmd = New OleDbCommand(lc_Qry, lc_Con)
        lc_Cmd.CommandType = CommandType.Text

        Try

            'Open connection 
            lc_Con.Open()

            'Execute Query
            lc_Dr = lc_Cmd.ExecuteReader()

            'load the data reader into the collection
            With lc_Dr

                Do While .Read = True

                    'create a instance of the class to place the data
                    lc_Class = New clsClass

                    'Copy the items
                    lc_Class.Id = CType(.Item("idClass"), UInteger)
                    lc_Class.Subject.Id = CType(IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject")), UInteger)
                    lc_Class.School.Id = CType(IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool")), UInteger)
                    lc_Class.Instructor.Id = CType(IIf(IsDBNull(.Item("idInstructor")), 0, .Item("idInstructor")), UInteger)
                    lc_Class.ClassName = CType(IIf(IsDBNull(.Item("ClassName")), "", .Item("ClassName")), String)
                    lc_Class.StartDate = CType(IIf(IsDBNull(.Item("StartDate")), "01/01/1900", .Item("StartDate")), Date)
                    lc_Class.EndDate = CType(IIf(IsDBNull(.Item("EndDate")), "01/01/1900", .Item("EndDate")), Date)
                    lc_Class.Location = CType(IIf(IsDBNull(.Item("Location")), "", .Item("Location")), String)
                    lc_Class.OutOfUse = CType(.Item("OutOfUse"), Boolean)

                    Add(lc_Class)

                    lc_Class = Nothing

                Loop

            End With
            'Close connection and cleanup
            lc_Dr = Nothing
            lc_Cmd.Dispose()
            lc_Con.Close()
            lc_Con.Dispose()
            lc_Con = Nothing

        Catch e As Exception

            'Cleanup
            lc_Cmd.Dispose()
            If lc_Con.State = ConnectionState.Open Then lc_Con.Close()
            lc_Con.Dispose()
            lc_Con = Nothing
            Throw New Exception("clsClassesCol.Load: " & e.Message.ToString, e)

        End Try

    End Sub
    ''' <summary>
    ''' Mirror of Load: keeps only rows whose OutOfUse is True, after fetching all rows.
    ''' </summary>
    Public Sub LoadOutOfUse()

        Dim lc_Qry As String = ""
        Dim lc_Con As OleDbConnection
        Dim lc_Cmd As OleDbCommand
        Dim lc_Dr As OleDbDataReader
        Dim lc_Class As clsClass

        'Define the query to be used
        lc_Qry = wpSelectQry


        'Create a new instance of the Connection and Command objects
        lc_Con = New OleDbConnection(clsGeneral.ConnectionString)
        lc_Cmd = New OleDbCommand(lc_Qry, lc_Con)
        lc_Cmd.CommandType = CommandType.Text

        Try

            'Open connection 
            lc_Con.Open()

            'Execute Query
            lc_Dr = lc_Cmd.ExecuteReader()

            'load the data reader into the collection
            With lc_Dr

                Do While .Read = True

                    'create a instance of the class to place the data
                    lc_Class = New clsClass

                    'Copy the items
                    lc_Class.Id = CType(.Item("idClass"), UInteger)
                    lc_Class.Subject.Id = CType(IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject")), UInteger)
                    lc_Class.School.Id = CType(IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool")), UInteger)
                    lc_Class.Instructor.Id = CType(IIf(IsDBNull(.Item("idInstructor")), 0, .Item("idInstructor")), UInteger)
                    lc_Class.ClassName = CType(IIf(IsDBNull(.Item("ClassName")), "", .Item("ClassName")), String)
                    lc_Class.StartDate = CType(IIf(IsDBNull(.Item("StartDate")), "01/01/1900", .Item("StartDate")), Date)
                    lc_Class.EndDate = CType(IIf(IsDBNull(.Item("EndDate")), "01/01/1900", .Item("EndDate")), Date)
                    lc_Class.Location = CType(IIf(IsDBNull(.Item("Location")), "", .Item("Location")), String)
                    lc_Class.OutOfUse = CType(.Item("OutOfUse"), Boolean)

                    ' Example: rows with OutOfUse False, True, False add only the second row.
                    If lc_Class.OutOfUse Then
                        Add(lc_Class)
                    End If

                    lc_Class = Nothing

                Loop

            End With
            'Close connection and cleanup
            lc_Dr = Nothing
            lc_Cmd.Dispose()
            lc_Con.Close()
            lc_Con.Dispose()
            lc_Con = Nothing

        Catch e As Exception

            'Cleanup
            lc_Cmd.Dispose()
            If lc_Con.State = ConnectionState.Open Then lc_Con.Close()
            lc_Con.Dispose()
            lc_Con = Nothing
            Throw New Exception("clsClassesCol.LoadOutOfUse: " & e.Message.ToString, e)

        End Try

    End Sub

    ''' <summary>
    ''' Each True flag ANDs one condition onto a base that limits rows to OutOfUse = FALSE; flags
    ''' left False add nothing, so a call with no arguments loads every in-use class. Example:
    ''' IdSchool = 3, ClassName = "Math", LoadBy(_idSchool:=True, _ClassName:=True) yields
    ''' [OutOfUse] = FALSE AND [idSchool] = 3 AND [ClassName] LIKE ? with one parameter %Math%.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _idClass As Boolean = False, _
                  Optional ByVal _idSubject As Boolean = False, _
                  Optional ByVal _idSchool As Boolean = False, _
                  Optional ByVal _idInstructor As Boolean = False, _
                  Optional ByVal _ClassName As Boolean = False, _
                  Optional ByVal _StartDate As Boolean = False, _
                  Optional ByVal _EndDate As Boolean = False, _
                  Optional ByVal _Location As Boolean = False)

        Dim cl_Class As clsClass = Nothing
        Dim cl_con As OleDbConnection = Nothing
        Dim cl_cmd As OleDbCommand = Nothing
        Dim cl_dr As OleDbDataReader = Nothing
        Dim lc_Qry As String = ""
        ' Base condition that every optional criterion below is ANDed onto.
        Dim lc_Where As String = " [OutOfUse] = FALSE "
        ' Collects values for the ? markers in the order the markers are appended to lc_Where.
        Dim lc_Params As New List(Of OleDbParameter)

        lc_Qry = wpSelectByQry

        If _idClass Then
            ' Ids are UInteger, so they are written into the SQL text as plain digits instead of
            ' being passed as parameters.
            lc_Where &= " AND    [idClass] = " & wpIdClass
        End If

        If _idSubject Then
            lc_Where &= " AND    [idSubject] = " & wpIdSubject
        End If

        If _idSchool Then
            lc_Where &= " AND    [idSchool] = " & wpIdSchool
        End If

        If _idInstructor Then
            lc_Where &= " AND    [idInstructor] = " & wpIdInstructor
        End If

        If _ClassName Then
            ' OLE DB binds ? markers by position, not by name, so each parameter must be added in
            ' the same order as its marker; the @ names are only labels.
            lc_Where &= " AND    [ClassName] LIKE ? "
            ' The % on each side makes this a substring match, so an empty ClassName matches every
            ' non-null name.
            lc_Params.Add(New OleDbParameter("@ClassName", "%" & wpClassName & "%"))
        End If

        If _StartDate Then
            ' BETWEEN includes both bounds: with First = 1 September and Second = 30 September,
            ' classes starting on either day match, and if First is later than Second no row
            ' matches.
            lc_Where &= " AND    [StartDate] BETWEEN ? AND ? "
            ' The parameter type is set to Date explicitly so the value is sent as a date rather
            ' than inferred from an Object.
            lc_Params.Add(New OleDbParameter("@First_StartDate", OleDbType.Date) With {.Value = wpFirst_StartDate})
            lc_Params.Add(New OleDbParameter("@Second_StartDate", OleDbType.Date) With {.Value = wpSecond_StartDate})
        End If

        If _EndDate Then
            lc_Where &= " AND    [EndDate] BETWEEN ? AND ? "
            lc_Params.Add(New OleDbParameter("@First_EndDate", OleDbType.Date) With {.Value = wpFirst_EndDate})
            lc_Params.Add(New OleDbParameter("@Second_EndDate", OleDbType.Date) With {.Value = wpSecond_EndDate})
        End If

        If _Location Then
            ' Exact match, unlike the LIKE on ClassName.
            lc_Where &= " AND    [Location] = ? "
            lc_Params.Add(New OleDbParameter("@Location", wpLocation))
        End If

        ' Inserts the finished WHERE body into the {0} of wpSelectByQry.
        lc_Qry = String.Format(lc_Qry, lc_Where)

        'Create a new instance of the Connection and Command objects
        cl_con = New OleDbConnection(clsGeneral.ConnectionString)
        cl_cmd = New OleDbCommand(lc_Qry, cl_con)
        ' When no parameterised criterion is chosen, the array is empty and the command runs with
        ' no parameters.
        cl_cmd.Parameters.AddRange(lc_Params.ToArray())

        Try

            'Open connection and execute the query
            cl_con.Open()
            cl_cmd.CommandType = CommandType.Text
            cl_dr = cl_cmd.ExecuteReader()

            With cl_dr
                Do While .Read = True


                    cl_Class = New clsClass
                    'Populate cl_Class with the data from the data reader
                    'Copy the items
                    cl_Class.Id = CType(.Item("idClass"), UInteger)
                    cl_Class.Subject.Id = CType(IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject")), UInteger)
                    cl_Class.School.Id = CType(IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool")), UInteger)
                    cl_Class.Instructor.Id = CType(IIf(IsDBNull(.Item("idInstructor")), 0, .Item("idInstructor")), UInteger)
                    cl_Class.ClassName = CType(IIf(IsDBNull(.Item("ClassName")), "", .Item("ClassName")), String)
                    cl_Class.StartDate = CType(IIf(IsDBNull(.Item("StartDate")), "01/01/1900", .Item("StartDate")), Date)
                    cl_Class.EndDate = CType(IIf(IsDBNull(.Item("EndDate")), "01/01/1900", .Item("EndDate")), Date)
                    cl_Class.Location = CType(IIf(IsDBNull(.Item("Location")), "", .Item("Location")), String)
                    cl_Class.OutOfUse = CType(.Item("OutOfUse"), Boolean)

                    ' No OutOfUse check here, unlike Load: the WHERE clause already limits the
                    ' rows.
                    Add(cl_Class)

                    cl_Class = Nothing

                Loop

            End With

            'Close connection and cleanup
            cl_dr.Close()
            cl_dr = Nothing
            cl_cmd.Dispose()
            cl_cmd = Nothing
            cl_con.Close()
            cl_con = Nothing

        Catch e As Exception

            'cleanup
            cl_Class = Nothing
            ' cl_dr is still Nothing if Open or ExecuteReader failed, so the reader is closed only
            ' when it was created.
            If cl_dr IsNot Nothing Then cl_dr.Close()
            cl_dr = Nothing
            cl_cmd.Dispose()
            cl_cmd = Nothing
            If cl_con.State = ConnectionState.Open Then cl_con.Close()
            cl_con = Nothing
            ' Wraps with the LoadBy prefix and keeps the original as InnerException.
            Throw New Exception("clsClassesCol.LoadBy: " & e.Message.ToString, e)

        End Try

    End Sub
    ''' <summary>
    ''' Same criteria and flags as LoadBy, but the base condition keeps only rows whose OutOfUse is
    ''' TRUE.
    ''' </summary>
    Public Sub LoadOutOfUseBy(Optional ByVal _idClass As Boolean = False, _
                  Optional ByVal _idSubject As Boolean = False, _
                  Optional ByVal _idSchool As Boolean = False, _
                  Optional ByVal _idInstructor As Boolean = False, _
                  Optional ByVal _ClassName As Boolean = False, _
                  Optional ByVal _StartDate As Boolean = False, _
                  Optional ByVal _EndDate As Boolean = False, _
                  Optional ByVal _Location As Boolean = False)

        Dim cl_Class As clsClass = Nothing
        Dim cl_con As OleDbConnection = Nothing
        Dim cl_cmd As OleDbCommand = Nothing
        Dim cl_dr As OleDbDataReader = Nothing
        Dim lc_Qry As String = ""
        ' Every optional criterion below is ANDed onto this base.
        Dim lc_Where As String = " [OutOfUse] = TRUE "
        Dim lc_Params As New List(Of OleDbParameter)

        lc_Qry = wpSelectByQry

        If _idClass Then
            lc_Where &= " AND    [idClass] = " & wpIdClass
        End If

        If _idSubject Then
            lc_Where &= " AND    [idSubject] = " & wpIdSubject
        End If

        If _idSchool Then
            lc_Where &= " AND    [idSchool] = " & wpIdSchool
        End If

        If _idInstructor Then
            lc_Where &= " AND    [idInstructor] = " & wpIdInstructor
        End If

        If _ClassName Then
            lc_Where &= " AND    [ClassName] LIKE ? "
            ' Same positional binding rule as LoadBy: parameters follow the order of the ?
            ' markers.
            lc_Params.Add(New OleDbParameter("@ClassName", "%" & wpClassName & "%"))
        End If

        If _StartDate Then
            lc_Where &= " AND    [StartDate] BETWEEN ? AND ? "
            lc_Params.Add(New OleDbParameter("@First_StartDate", OleDbType.Date) With {.Value = wpFirst_StartDate})
            lc_Params.Add(New OleDbParameter("@Second_StartDate", OleDbType.Date) With {.Value = wpSecond_StartDate})
        End If

        If _EndDate Then
            lc_Where &= " AND    [EndDate] BETWEEN ? AND ? "
            lc_Params.Add(New OleDbParameter("@First_EndDate", OleDbType.Date) With {.Value = wpFirst_EndDate})
            lc_Params.Add(New OleDbParameter("@Second_EndDate", OleDbType.Date) With {.Value = wpSecond_EndDate})
        End If

        If _Location Then
            lc_Where &= " AND    [Location] = ? "
            lc_Params.Add(New OleDbParameter("@Location", wpLocation))
        End If

        ' Fills {0} of wpSelectByQry with the finished WHERE body.
        lc_Qry = String.Format(lc_Qry, lc_Where)

        'Create a new instance of the Connection and Command objects
        cl_con = New OleDbConnection(clsGeneral.ConnectionString)
        cl_cmd = New OleDbCommand(lc_Qry, cl_con)
        cl_cmd.Parameters.AddRange(lc_Params.ToArray())

        Try

            'Open connection and execute the query
            cl_con.Open()
            cl_cmd.CommandType = CommandType.Text
            cl_dr = cl_cmd.ExecuteReader()

            With cl_dr
                Do While .Read = True


                    cl_Class = New clsClass
                    'Populate cl_Class with the data from the data reader
                    'Copy the items
                    cl_Class.Id = CType(.Item("idClass"), UInteger)
                    cl_Class.Subject.Id = CType(IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject")), UInteger)
                    cl_Class.School.Id = CType(IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool")), UInteger)
                    cl_Class.Instructor.Id = CType(IIf(IsDBNull(.Item("idInstructor")), 0, .Item("idInstructor")), UInteger)
                    cl_Class.ClassName = CType(IIf(IsDBNull(.Item("ClassName")), "", .Item("ClassName")), String)
                    cl_Class.StartDate = CType(IIf(IsDBNull(.Item("StartDate")), "01/01/1900", .Item("StartDate")), Date)
                    cl_Class.EndDate = CType(IIf(IsDBNull(.Item("EndDate")), "01/01/1900", .Item("EndDate")), Date)
                    cl_Class.Location = CType(IIf(IsDBNull(.Item("Location")), "", .Item("Location")), String)
                    cl_Class.OutOfUse = CType(.Item("OutOfUse"), Boolean)

                    ' The WHERE clause already limits rows to out-of-use classes, so every row
                    ' read is added.
                    Add(cl_Class)

                    cl_Class = Nothing

                Loop

            End With

            'Close connection and cleanup
            cl_dr.Close()
            cl_dr = Nothing
            cl_cmd.Dispose()
            cl_cmd = Nothing
            cl_con.Close()
            cl_con = Nothing

        Catch e As Exception

            'cleanup
            cl_Class = Nothing
            ' Closes the reader only if ExecuteReader returned one before the failure.
            If cl_dr IsNot Nothing Then cl_dr.Close()
            cl_dr = Nothing
            cl_cmd.Dispose()
            cl_cmd = Nothing
            If cl_con.State = ConnectionState.Open Then cl_con.Close()
            cl_con = Nothing
            Throw New Exception("clsClassesCol.LoadOutOfUseBy: " & e.Message.ToString, e)

        End Try

    End Sub

#End Region
#Region "Saving Methods"
    ''' <summary>
    ''' Deletes the class's column-order rows, student links and evaluation-category links, then the
    ''' tblClass row itself, all in one transaction, so either all four deletes take effect or none
    ''' do. The collection in memory is not changed.
    ''' </summary>
    Public Sub RollBack(ByVal _idClass As UInteger)
        Dim lc_con As OleDbConnection = Nothing
        Dim lc_cmd As OleDbCommand = Nothing
        Dim lc_Qry As String = ""

        lc_con = New OleDbConnection(clsGeneral.ConnectionString)
        ' Opened outside the Try, so a failure here propagates unwrapped and no transaction is
        ' started.
        lc_con.Open()

        'As we are making multiple deletes, we wll put everything inside a transaction
        Dim lc_tran As OleDbTransaction = lc_con.BeginTransaction

        Try

            'Delete column order
            lc_Qry = wpRollBackColumnOrder
            lc_Qry = String.Format(lc_Qry, _idClass)
            lc_cmd = New OleDbCommand(lc_Qry, lc_con)
            ' Each command must carry the transaction explicitly, because OLE DB refuses to run a
            ' command on a connection with a pending transaction otherwise.
            lc_cmd.Transaction = lc_tran
            lc_cmd.CommandType = CommandType.Text
            ' Affected row counts are not checked, so an id with no rows in a table is not treated
            ' as an error.
            lc_cmd.ExecuteNonQuery()

            'Delete Class_Student
            lc_Qry = wpRollBackClass_Student
            lc_Qry = String.Format(lc_Qry, _idClass)
            lc_cmd = New OleDbCommand(lc_Qry, lc_con)
            lc_cmd.Transaction = lc_tran
            lc_cmd.CommandType = CommandType.Text
            lc_cmd.ExecuteNonQuery()

            'Delete Class_EvalCat
            lc_Qry = wpRollBackClass_EvaluationCategory
            lc_Qry = String.Format(lc_Qry, _idClass)
            lc_cmd = New OleDbCommand(lc_Qry, lc_con)
            lc_cmd.Transaction = lc_tran
            lc_cmd.CommandType = CommandType.Text
            lc_cmd.ExecuteNonQuery()

            'Delete class
            lc_Qry = wpRollBackClass
            lc_Qry = String.Format(lc_Qry, _idClass)
            lc_cmd = New OleDbCommand(lc_Qry, lc_con)
            lc_cmd.Transaction = lc_tran
            lc_cmd.CommandType = CommandType.Text
            ' The parent row goes last so that no child row is left referring to a class that has
            ' already been deleted.
            lc_cmd.ExecuteNonQuery()

            'Commit the Transaction
            lc_tran.Commit()
            lc_cmd.Dispose()
            lc_con.Close()
            lc_con = Nothing

        Catch ex As Exception

            'Roll back the transaction in case of an error
            If lc_tran IsNot Nothing Then lc_tran.Rollback()
            lc_cmd = Nothing
            'make sure the connection is closed
            If lc_con.State = ConnectionState.Open Then
                lc_con.Close()
            End If
            lc_con = Nothing
            ' Wraps with the RollBack prefix and keeps the original as InnerException.
            Throw New Exception("clsClassesCol.RollBack: " & ex.Message.ToString, ex)
        End Try

    End Sub

#End Region
End Class
