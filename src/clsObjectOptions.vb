' Stores object option records by name in a hashtable, built either from a name, an attribute
' table and a list of XML property elements, or from a ready record. Records are read back through
' the default Item property and Keys, and Replace swaps an entry.
Option Compare Text

#Region " Imports "

Imports System.Xml

#End Region


Class clsObjectOptions
    'Populated with values from objectoptions.xml
    Private COMPONENT_NAME As String

    Sub New()
        COMPONENT_NAME = "clsObjectOptions"
    End Sub

    Private m_ObjectOptions As New Hashtable
    ''' <summary>
    ''' Each property element adds its Name attribute as key, with an Output flag that is True only
    ''' when that attribute equals 1. A duplicate property name or option name makes Hashtable.Add
    ''' throw.
    ''' </summary>
    Public Sub Add(ByVal Name As String, _
                   ByVal Attributes As Hashtable, _
                   ByVal xmlProperties As XmlNodeList)
        Dim objectOption As basMain.stObjectOption
        Dim properties As Hashtable
        Dim xeProperty As XmlElement
        Dim propertyOption As basMain.stProperty

        objectOption = New basMain.stObjectOption
        objectOption.Name = Name
        objectOption.Attributes = Attributes
        properties = New Hashtable
        If Not xmlProperties Is Nothing Then
            For Each xeProperty In xmlProperties
                propertyOption = New basMain.stProperty
                propertyOption.Name = xeProperty.GetAttribute("Name")
                propertyOption.Output = xeProperty.GetAttribute("Output") = "1"
                properties.Add(propertyOption.Name, propertyOption)
            Next
        End If
        objectOption.Properties = properties
        m_ObjectOptions.Add(Name, objectOption)
    End Sub
    Public Sub Add(ByVal Name As String, _
                   ByVal ObjectOption As basMain.stObjectOption)

        m_ObjectOptions.Add(Name, ObjectOption)
    End Sub

    ''' <summary>
    ''' Removing a missing name does nothing in a Hashtable, so this also adds a new name.
    ''' </summary>
    Public Sub Replace(ByVal Name As String, _
                       ByVal ObjectOption As basMain.stObjectOption)
        m_ObjectOptions.Remove(Name)
        m_ObjectOptions.Add(Name, ObjectOption)
    End Sub

    'default property
    Default Public ReadOnly Property Item(ByVal Name As String) As basMain.stObjectOption
        Get
            Return m_ObjectOptions(Name)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_ObjectOptions.Count
        End Get
    End Property

    Public ReadOnly Property Keys() As ICollection
        Get
            Return m_ObjectOptions.Keys
        End Get
    End Property

    Public Sub Clear()
        m_ObjectOptions.Clear()
    End Sub

End Class


''' <summary>
''' A plain name and value pair with no behaviour of its own.
''' </summary>
Public Class clsAttribute
    Public Name As String
    Public Value As String
End Class
