''' <summary>
''' Represents a tweak which contains interval selecter.
''' </summary>
Public Class IntervalSetting
    Implements Interfaces.IIntervalSelecter

    ''' <summary>
    ''' The bounds and step are stored as given and only reported through the interface; the Value
    ''' setter writes whatever integer it receives.
    ''' </summary>
    Public Sub New(ByVal key As String, ByVal title As String, _
                   ByVal description As String, ByVal defaultValue As Integer, ByVal minimum As Integer, ByVal maximum As Integer, ByVal [step] As Integer)
        Me.key = key
        m_title = title
        m_description = description
        Me.defaultValue = defaultValue
        m_minimum = minimum
        m_maximum = maximum
        m_step = [step]
    End Sub

    Private key As String
    Private m_title As String
    Private m_description As String
    Private defaultValue As Integer
    Private m_minimum As Integer
    Private m_maximum As Integer
    Private m_step As Integer

    Public ReadOnly Property Title() As String Implements Interfaces.IIntervalSelecter.Name
        Get
            Return m_title
        End Get
    End Property
    Public ReadOnly Property Description() As String Implements Interfaces.IIntervalSelecter.Description
        Get
            Return m_description
        End Get
    End Property
    Public Property Value() As Integer Implements Interfaces.IIntervalSelecter.Value
        Get
            ' With nothing stored, RegistryKey.GetValue hands back the boxed default, which takes
            ' the Integer branch and is cached, so a default of 30 reads as 30; a stored DWORD
            ' also comes back as an Integer.
            Return RegistrySettings.GetValue(Of Integer)(key, defaultValue)
        End Get
        Set(ByVal value As Integer)
            ' The write also replaces the cached entry, so every IntervalSetting or [Get] call
            ' with the same key sees the new value.
            RegistrySettings.SetValue(Of Integer)(key, value)
        End Set
    End Property
    Public ReadOnly Property Minimum() As Integer Implements Interfaces.IIntervalSelecter.MinVal
        Get
            Return m_minimum
        End Get
    End Property
    Public ReadOnly Property Maximum() As Integer Implements Interfaces.IIntervalSelecter.MaxVal
        Get
            Return m_maximum
        End Get
    End Property
    Public ReadOnly Property [Step]() As Integer Implements Interfaces.IIntervalSelecter.[Step]
        Get
            Return m_step
        End Get
    End Property

    ''' <summary>
    ''' Reads the same cache as Value without needing an instance.
    ''' </summary>
    Public Shared Function [Get](ByVal key As String, ByVal defaultValue As Integer) As Integer
        Return RegistrySettings.GetValue(Of Integer)(key, defaultValue)
    End Function


End Class
