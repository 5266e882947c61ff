' Exposes a set of SerialPort settings and operations as Overridable members, each of which only
' forwards to the same member of MyBase with no checks or changes. A CSerialPort therefore behaves
' like a plain SerialPort until a subclass overrides a member. The usual SerialPort order still
' applies: set PortName and ReadBufferSize before Open, and read or write only while IsOpen is
' True.
Imports System.IO.Ports
' シールされないクラスである
' オーバーライドできるメソッドに仮想であることを示すOverridableを付与する
''' <summary>
''' SerialPort members are not virtual, so these Shadows Overridable copies let a derived class
''' replace them. Calls through a SerialPort-typed reference bypass these copies and any override,
''' so callers must hold a CSerialPort.
''' </summary>
Public Class CSerialPort
    Inherits SerialPort

    ''' <summary>
    ''' SerialPort rejects a PortName change while the port is open.
    ''' </summary>
    Public Overridable Shadows Property PortName As String
        Get
            Return MyBase.PortName
        End Get
        Set(value As String)
            MyBase.PortName = value
        End Set
    End Property
    Public Overridable Shadows Property BaudRate As Integer
        Get
            Return MyBase.BaudRate
        End Get
        Set(value As Integer)
            MyBase.BaudRate = value
        End Set
    End Property
    Public Overridable Shadows Property DataBits As Integer
        Get
            Return MyBase.DataBits
        End Get
        Set(value As Integer)
            MyBase.DataBits = value
        End Set
    End Property
    Public Overridable Shadows Property Parity As Parity
        Get
            Return MyBase.Parity
        End Get
        Set(value As Parity)
            MyBase.Parity = value
        End Set
    End Property
    Public Overridable Shadows Property StopBits As StopBits
        Get
            Return MyBase.StopBits
        End Get
        Set(value As StopBits)
            MyBase.StopBits = value
        End Set
    End Property
    Public Overridable Shadows Property NewLine As String
        Get
            Return MyBase.NewLine
        End Get
        Set(value As String)
            MyBase.NewLine = value
        End Set
    End Property
    ''' <summary>
    ''' SerialPort rejects a ReadBufferSize change while the port is open.
    ''' </summary>
    Public Overridable Shadows Property ReadBufferSize As Integer
        Get
            Return MyBase.ReadBufferSize
        End Get
        Set(value As Integer)
            MyBase.ReadBufferSize = value
        End Set
    End Property
    ''' <summary>
    ''' ReadByte and ReadLine raise TimeoutException when nothing arrives within this many
    ''' milliseconds.
    ''' </summary>
    Public Overridable Shadows Property ReadTimeout As Integer
        Get
            Return MyBase.ReadTimeout
        End Get
        Set(value As Integer)
            MyBase.ReadTimeout = value
        End Set
    End Property
    Public Overridable Shadows ReadOnly Property BytesToRead As Integer
        Get
            Return MyBase.BytesToRead
        End Get
    End Property
    Public Overridable Shadows ReadOnly Property IsOpen As Boolean
        Get
            Return MyBase.IsOpen
        End Get
    End Property
    Public Overridable Shadows Sub Open()
        MyBase.Open()
    End Sub
    Public Overridable Shadows Sub Close()
        MyBase.Close()
    End Sub
    Public Overridable Shadows Sub DiscardInBuffer()
        MyBase.DiscardInBuffer()
    End Sub
    Public Overridable Shadows Sub DiscardOutBuffer()
        MyBase.DiscardOutBuffer()
    End Sub
    ''' <summary>
    ''' Returns one received byte as a value from 0 to 255.
    ''' </summary>
    Public Overridable Shadows Function ReadByte() As Integer
        Return MyBase.ReadByte()
    End Function
    ''' <summary>
    ''' Blocks until the NewLine string arrives and returns the text before it.
    ''' </summary>
    Public Overridable Shadows Function ReadLine() As [String]
        Return MyBase.ReadLine()
    End Function
    ''' <summary>
    ''' Sends the text encoded with the port's Encoding, without appending NewLine.
    ''' </summary>
    Public Overridable Shadows Sub Write(ByVal text As [String])
        MyBase.Write(text)
    End Sub

End Class
