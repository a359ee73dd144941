Namespace Common

    ''' <summary>
    ''' Base of a program's menu options: one option key, the parameters that go with it and the
    ''' window that runs it. A key may carry its parameters after semicolons ("OA;34" runs "OA"
    ''' with ParameterList {"34"}); PerformOption, written by each program, runs the key.
    ''' </summary>
    Public MustInherit Class BaseMenuOptions

        Private m_OptionKeys As String = ""
        Private m_ParameterList As List(Of String)

        Public Property OptionKeys() As String
            Get
                Return Me.m_OptionKeys
            End Get
            Set(ByVal Value As String)
                Me.m_OptionKeys = Value
            End Set
        End Property

        Public Property ParameterList() As List(Of String)
            Get
                If Me.m_ParameterList Is Nothing Then Me.m_ParameterList = New List(Of String)
                Return Me.m_ParameterList
            End Get
            Set(ByVal Value As List(Of String))
                Me.m_ParameterList = Value
            End Set
        End Property

        Public Property ParentForm As Form

        Public Sub New(ByVal MenuOptionKeys As String)
            Dim Parts As String() = If(MenuOptionKeys, String.Empty).Split(";"c)
            Me.m_OptionKeys = Parts(0)
            Me.m_ParameterList = New List(Of String)(Parts.Skip(1))
        End Sub

        Public MustOverride Sub PerformOption()
    End Class
End Namespace
