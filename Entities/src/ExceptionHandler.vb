''' <summary>
''' Holds five integer values, each exposed through a read/write property that stores to and returns
''' from its own private field with no checks or conversion. Every value starts at zero until a
''' caller sets it.
''' </summary>
Public Class ExceptionHandler

    Public Property MissingRequiredDataItem() As Integer
        Get
            Return m_MissingRequiredDataItems
        End Get
        Set(ByVal value As Integer)
            m_MissingRequiredDataItems = value
        End Set
    End Property
    ''' <summary>
    ''' Backing field names here and below differ from the property names (for example ShowMessage
    ''' stores into m_DisplayMessage), so search for both names when tracing where a value is read
    ''' or written.
    ''' </summary>
    Private m_MissingRequiredDataItems As Integer

    Public Property DataItemValidationError() As Integer
        Get
            Return m_DataItemValidation
        End Get
        Set(ByVal value As Integer)
            m_DataItemValidation = value
        End Set
    End Property
    Private m_DataItemValidation As Integer

    Public Property InvalidSegmentError() As Integer
        Get
            Return m_InvalidSegment
        End Get
        Set(ByVal value As Integer)
            m_InvalidSegment = value
        End Set
    End Property
    Private m_InvalidSegment As Integer

    Public Property InvalidDataLengthError() As Integer
        Get
            Return m_InvalidDataLength
        End Get
        Set(ByVal value As Integer)
            m_InvalidDataLength = value
        End Set
    End Property
    Private m_InvalidDataLength As Integer

    Public Property ShowMessage() As Integer
        Get
            Return m_DisplayMessage
        End Get
        Set(ByVal value As Integer)
            m_DisplayMessage = value
        End Set
    End Property
    Private m_DisplayMessage As Integer

End Class
