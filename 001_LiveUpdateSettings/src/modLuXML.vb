Imports System.Xml

Module modLuXML

#Region "attributes"

    Private Const PRODUCT As String = "product"
    Private Const PC As String = "pc"
    Private Const NAME As String = "name"
    Private Const VERSION As String = "version"

    ''' <summary>
    ''' Entries are added per attribute in document order, so indexes line up across the lists only
    ''' if every product element carries all three attributes.
    ''' </summary>
    Private pcList As New ArrayList
    Private nameList As New ArrayList
    Private versionList As New ArrayList

#End Region

#Region "do functions"

    ''' <summary>
    ''' XMLReader only appends, so call this before reading a file again to avoid duplicates. Lists
    ''' handed out earlier keep their old contents.
    ''' </summary>
    Public Sub init()
        On Error GoTo ErrExit
        pcList = New ArrayList
        nameList = New ArrayList
        versionList = New ArrayList
ErrExit:
    End Sub


    ''' <summary>
    ''' Returns the module's own list, so changes made by the caller show up here.
    ''' </summary>
    Public Function getPcList() As ArrayList
        On Error GoTo ErrExit
        Return pcList
ErrExit:
    End Function

    Public Function getNameList() As ArrayList
        On Error GoTo ErrExit
        Return nameList
ErrExit:
    End Function

    Public Function getVersionList() As ArrayList
        On Error GoTo ErrExit
        Return versionList
ErrExit:
    End Function

    ''' <summary>
    ''' Afterwards the lists hold just the given product, as when the client is started by an
    ''' application.
    ''' </summary>
    Public Sub setInvokingProduct(ByVal guid As String, ByVal version As String, ByVal name As String)
        init()
        pcList.Add(guid)
        nameList.Add(name)
        versionList.Add(version)
    End Sub

#End Region

#Region "XML reader functions"
    Public Sub XMLReader(ByVal fileName As String)
        ' The null XmlResolver keeps external DTDs and entities from being fetched.
        On Error GoTo ErrExit
        'open xml file
        Dim reader As Xml.XmlReader = New Xml.XmlTextReader(fileName) With {.XmlResolver = Nothing}
        ' From here any error jumps to CloseReader, so a parse error partway through keeps the
        ' entries already added, and the error is logged.
        On Error GoTo CloseReader

        'process each XML node
        While (reader.Read)
            Select Case reader.NodeType

                'root element
                Case XmlNodeType.Element

                    If reader.AttributeCount > 0 Then
                        ' Element and attribute names are compared lower-cased, so <Product
                        ' PC="..."> also matches. Nesting depth does not matter.
                        If (PRODUCT.Equals(reader.Name.ToLower)) Then
                            While reader.MoveToNextAttribute 'Step through Attributes
                                If (PC.Equals(reader.Name.ToLower)) Then
                                    pcList.Add(reader.Value)
                                ElseIf (NAME.Equals(reader.Name.ToLower)) Then
                                    nameList.Add(reader.Value)
                                Else
                                    If (VERSION.Equals(reader.Name.ToLower)) Then
                                        versionList.Add(reader.Value)
                                    End If
                                End If
                            End While
                        End If
                        ' within XML root element

                    End If

                'root attributes
                Case XmlNodeType.Attribute
                    'nothing to do here

                'Text content of a traditional XML element.
                Case XmlNodeType.Text
                    'nothing to do here

                'CDATA sections are used to escape blocks of text containing characters
                'which would otherwise be recognized as markup.
                Case XmlNodeType.CDATA
                    'nothing to do here. No access needed

                'Reference to an entity.
                Case XmlNodeType.EntityReference
                    'nothing to do here. No access needed

                'represents an entity declaration
                Case XmlNodeType.Entity
                    'not implemented/used in .NET

                'Processing instructions look similar to elements, 
                'but are used by XML applications.
                Case XmlNodeType.ProcessingInstruction
                    'nothing to do here. No access needed

                'Comment content
                Case XmlNodeType.Comment

            End Select

        End While

CloseReader:
        If Err.Number <> 0 Then
            debug(LU_ERROR + Err.Description, modLuLog.getLocationString( _
                  System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name))
        End If
        reader.Close()
        reader = Nothing

ErrExit:
    End Sub
#End Region

End Module
