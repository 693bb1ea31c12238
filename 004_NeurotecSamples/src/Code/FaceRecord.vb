' Holds one enrolled face record: a numeric id, feature bytes, a face identifier, the enrollment
' time, a GUID and a reduced copy of the face attributes. Id is the only member that can change
' after construction.
Imports Neurotec.Biometrics

Namespace Code
Public Class FaceRecord
    Public Sub New(ByVal id As Integer, ByVal features() As Byte, ByVal faceId As String, ByVal enrollTime As Date, ByVal attributes As NLAttributes, ByVal guid As Guid)
        Me.m_Id = id
        Me.m_Features = features
        Me.m_FaceId = faceId
        Me.m_EnrollTime = enrollTime
        ' A fresh NLAttributes receives only the bounding rectangle, roll and both eye centres, so
        ' the record does not keep the caller's attributes object.
        Dim newAttributes As New NLAttributes
        newAttributes.BoundingRect = attributes.BoundingRect
        newAttributes.Roll = attributes.Roll
        newAttributes.LeftEyeCenter = attributes.LeftEyeCenter
        newAttributes.RightEyeCenter = attributes.RightEyeCenter
        Me.m_Attributes = newAttributes
        Me.m_Guid = guid
    End Sub
    Private m_Id As Integer
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property
    ''' <summary>
    ''' ReadOnly only stops the field from being reassigned. The array passed in is stored as given,
    ''' and its contents can still change through Features.
    ''' </summary>
    Private ReadOnly m_Features() As Byte
    Public ReadOnly Property Features() As Byte()
        Get
            Return m_Features
        End Get
    End Property
    Private ReadOnly m_FaceId As String
    Public ReadOnly Property FaceId() As String
        Get
            Return m_FaceId
        End Get
    End Property
    Private ReadOnly m_EnrollTime As Date
    Public ReadOnly Property EnrollTime As Date
        Get
            Return m_EnrollTime
        End Get
    End Property
    Private ReadOnly m_Attributes As NLAttributes
    Public ReadOnly Property Attributes As NLAttributes
        Get
            Return m_Attributes
        End Get
    End Property
    Private ReadOnly m_Guid As Guid
    Public ReadOnly Property Guid As Guid
        Get
            Return m_Guid
        End Get
    End Property
End Class
End Namespace
