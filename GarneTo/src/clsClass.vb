Imports System.Data.OleDb
''' <summary>
''' One row of tblClass. Load reads it by Id, retired or not. NULL dates read as 1900-01-01, which
''' stands for "no date".
''' </summary>
Public Class clsClass

#Region "Atributos"

    Private wpId As UInteger
    ''' <summary>
    ''' Subject, School and Instructor are never Nothing after construction; Load fills only their
    ''' Id and leaves the rest of each object at its defaults.
    ''' </summary>
    Private wpSubject As clsSubject
    Private wpSchool As clsSchool
    Private wpInstructor As clsInstructor
    Private wpClassName As String
    Private wpStartDate As Date
    Private wpEndDate As Date
    Private wpLocation As String
    Private wpOutOfUse As Boolean

    ''' <summary>
    ''' The single ? is the class id, filled by position from wpId in Load.
    ''' </summary>
    Private wpSelectQry As String = " SELECT    [idClass] " & _
                                    " ,         [idSubject] " & _
                                    " ,         [idSchool] " & _
                                    " ,         [idInstructor] " & _
                                    " ,         [ClassName] " & _
                                    " ,         [StartDate] " & _
                                    " ,         [EndDate] " & _
                                    " ,         [Location] " & _
                                    " ,         [OutOfUse] " & _
                                    " FROM      tblClass " & _
                                    " WHERE     [idClass] = ? "

#End Region

#Region "Propiedades"

    Public Property Id() As UInteger
        Get
            Return wpId
        End Get
        Set(ByVal value As UInteger)
            wpId = value
        End Set
    End Property

    Public Property Subject() As clsSubject
        Get
            Return wpSubject
        End Get
        Set(ByVal value As clsSubject)
            wpSubject = value
        End Set
    End Property

    Public Property School() As clsSchool
        Get
            Return wpSchool
        End Get
        Set(ByVal value As clsSchool)
            wpSchool = value
        End Set
    End Property

    Public Property Instructor() As clsInstructor
        Get
            Return wpInstructor
        End Get
        Set(ByVal value As clsInstructor)
            wpInstructor = value
        End Set
    End Property

    Public Property ClassName() As String
        Get
            Return wpClassName
        End Get
        Set(ByVal value As String)
            wpClassName = value
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            Return wpStartDate
        End Get
        Set(ByVal value As Date)
            wpStartDate = value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            Return wpEndDate
        End Get
        Set(ByVal value As Date)
            wpEndDate = value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return wpLocation
        End Get
        Set(ByVal value As String)
            wpLocation = value
        End Set
    End Property

    Public Property OutOfUse() As Boolean
        Get
            Return wpOutOfUse
        End Get
        Set(ByVal value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

#End Region

#Region "Constructor y Destructor"

    ''' <summary>
    ''' Going through Dispose gives a new object the same defaults as a reset one, with the related
    ''' objects already created, so Load can write their Id at once.
    ''' </summary>
    Public Sub New()
        Call Dispose()
    End Sub

    ''' <summary>
    ''' Resets every field in place to its default; related objects get fresh instances, never
    ''' Nothing. It touches no connection.
    ''' </summary>
    Public Sub Dispose()
        ' Id is reset too, so after a failed Load the caller must set Id again before retrying.
        wpId = 0
        wpSubject = New clsSubject
        wpSchool = New clsSchool
        wpInstructor = New clsInstructor
        wpClassName = ""
        wpStartDate = #1/1/1900#
        wpEndDate = #1/1/1900#
        wpLocation = ""
        wpOutOfUse = False
    End Sub

#End Region

#Region "Métodos de negocio"

    Public Sub Load()

        ' The connection string is read from clsGeneral on each call, so it has to be set before
        ' the first Load.
        Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(wpSelectQry, cn)
        Dim reader As OleDbDataReader
        ' OLE DB ignores the name "@Id"; the value fills the one ? in wpSelectQry by its position.
        cmd.Parameters.AddWithValue("@Id", wpId)

        Try
            cn.Open()
            cmd.CommandType = CommandType.Text
            reader = cmd.ExecuteReader
            With reader
                ' When no row matches, the fields keep their previous values.
                Do While .Read
                    ' IIf evaluates both arms and returns Object, which is converted to the
                    ' field's type on assignment; for a NULL column the default in the first arm
                    ' is used.
                    wpId = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                    wpSubject.Id = IIf(IsDBNull(.Item("idSubject")), 0, .Item("idSubject"))
                    wpSchool.Id = IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool"))
                    wpInstructor.Id = IIf(IsDBNull(.Item("idInstructor")), 0, .Item("idInstructor"))
                    wpClassName = IIf(IsDBNull(.Item("ClassName")), "", .Item("ClassName"))
                    ' A stored NULL and a real 1900-01-01 read back the same, so the two cannot be
                    ' told apart after loading.
                    wpStartDate = IIf(IsDBNull(.Item("StartDate")), #1/1/1900#, .Item("StartDate"))
                    wpEndDate = IIf(IsDBNull(.Item("EndDate")), #1/1/1900#, .Item("EndDate"))
                    wpLocation = IIf(IsDBNull(.Item("Location")), "", .Item("Location"))
                    ' NULL reads as False, so a class with no OutOfUse value counts as in use.
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                Loop
                ' The reader is closed before the command and the connection are released; this
                ' clean-up runs only on success, and the Catch repeats it for failures.
                .Close()
            End With
            cmd.Dispose()
            cn.Close()
            cn.Dispose()

        Catch ex As Exception
            ' On failure the object is reset to its defaults before the error is rethrown.
            Call Dispose()
            reader = Nothing
            cmd.Dispose()
            ' The state check covers a failure in cn.Open itself, when there is no open connection
            ' to close.
            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            ' The new exception keeps ex as InnerException and prefixes its message with the
            ' runtime type name and ".Load: ".
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try

    End Sub

#End Region

End Class
