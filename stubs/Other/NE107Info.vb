' Stand-in for NE107Info (outside host library that can't be had here): the device's diagnostic
' events in NE 107 groups, read from the plain data file NE107Info.xml in the given application path:
'   <NE107Info>
'     <Categories><Category Bit="7" Name="Failure" /> …</Categories>
'     <NE107_EVENT_GROUPS>                       (the event groups table; the name is the caller's)
'       <EventGroup ID="0" Name="…" CategoryMask="128" MappingFixed="true">
'         <Event ID="3" labelRef="$…$" />        (ID = bit of the group's detailed status word)
'       </EventGroup>
'     </NE107_EVENT_GROUPS>
'   </NE107Info>
' CategoryMask bits: 7 failure, 5 out of specification, 4 function check, 2 maintenance required,
' 0 information.
Namespace Global.NE107Info

    ''' <summary>The event groups and categories of a device.</summary>
    Public Class InformationSet

        Private Const DATA_FILE_NAME As String = "NE107Info.xml"
        Private Const DEFAULT_EVENT_GROUPS_TABLE As String = "NE107_EVENT_GROUPS"

        Private m_Groups As New ArrayList()
        Private m_Categories As New Dictionary(Of Integer, String)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Loads the event groups and their events from the table eventGroupsTableName (Nothing =
        ''' NE107_EVENT_GROUPS) of the data file in a_AppPath. A missing file or table throws.
        ''' </summary>
        Public Sub LoadGroupsAndEvents(ByVal a_AppPath As String, ByVal eventGroupsTableName As String)
            Dim l_TableName As String = If(String.IsNullOrEmpty(eventGroupsTableName), DEFAULT_EVENT_GROUPS_TABLE, eventGroupsTableName)
            Dim l_Table As Xml.XmlNode = LoadFile(a_AppPath).DocumentElement.SelectSingleNode(l_TableName)
            If l_Table Is Nothing Then
                Throw New InvalidOperationException("NE107 data: table " & l_TableName & " is missing.")
            End If
            Dim l_Groups As New ArrayList()
            For Each l_GroupNode As Xml.XmlNode In l_Table.SelectNodes("EventGroup")
                Dim l_Group As New EventGroup(CInt(Attribute(l_GroupNode, "ID", "0")), CByte(Attribute(l_GroupNode, "CategoryMask", "0")), Boolean.Parse(Attribute(l_GroupNode, "MappingFixed", "true")))
                For Each l_EventNode As Xml.XmlNode In l_GroupNode.SelectNodes("Event")
                    l_Group.AddEvent(New [Event](CInt(Attribute(l_EventNode, "ID", "0")), Attribute(l_EventNode, "labelRef", "")))
                Next
                l_Groups.Add(l_Group)
            Next
            m_Groups = l_Groups
        End Sub

        ''' <summary>Loads the NE 107 categories (status bit and name) from the data file in a_AppPath.</summary>
        Public Sub LoadCategories(ByVal a_AppPath As String)
            Dim l_Categories As New Dictionary(Of Integer, String)
            For Each l_Node As Xml.XmlNode In LoadFile(a_AppPath).DocumentElement.SelectNodes("Categories/Category")
                l_Categories(CInt(Attribute(l_Node, "Bit", "0"))) = Attribute(l_Node, "Name", "")
            Next
            m_Categories = l_Categories
        End Sub

        ''' <summary>
        ''' The event groups (EventGroup objects) in file order. a_OnlyConfigurable = True gives only
        ''' the groups whose category mapping is not fixed.
        ''' </summary>
        Public Function GetEventGroups(ByVal a_OnlyConfigurable As Boolean) As ArrayList
            Dim l_Result As New ArrayList()
            For Each l_Group As EventGroup In m_Groups
                If Not a_OnlyConfigurable OrElse Not l_Group.MappingFixed Then
                    l_Result.Add(l_Group)
                End If
            Next
            Return l_Result
        End Function

        Private Shared Function LoadFile(ByVal a_AppPath As String) As Xml.XmlDocument
            Dim l_Document As New Xml.XmlDocument()
            l_Document.Load(IO.Path.Combine(If(a_AppPath, ""), DATA_FILE_NAME))
            Return l_Document
        End Function

        Private Shared Function Attribute(ByVal a_Node As Xml.XmlNode, ByVal a_Name As String, ByVal a_Default As String) As String
            Dim l_Attribute As Xml.XmlAttribute = a_Node.Attributes(a_Name)
            Return If(l_Attribute Is Nothing, a_Default, l_Attribute.Value)
        End Function

    End Class

    ''' <summary>A group of events sharing one detailed status word and one NE 107 category.</summary>
    Public Class EventGroup

        Private m_ID As Integer
        Private m_CategoryMask As Byte
        Private m_MappingFixed As Boolean
        Private m_Events As New ArrayList()

        Friend Sub New(ByVal a_ID As Integer, ByVal a_CategoryMask As Byte, ByVal a_MappingFixed As Boolean)
            m_ID = a_ID
            m_CategoryMask = a_CategoryMask
            m_MappingFixed = a_MappingFixed
        End Sub

        ''' <summary>The group number (index of its detailed status word).</summary>
        Public ReadOnly Property ID() As Integer
            Get
                Return m_ID
            End Get
        End Property

        ''' <summary>The NE 107 category bits of the group.</summary>
        Public ReadOnly Property CategoryMask() As Byte
            Get
                Return m_CategoryMask
            End Get
        End Property

        ''' <summary>True: the category mapping can't be changed in the device.</summary>
        Public ReadOnly Property MappingFixed() As Boolean
            Get
                Return m_MappingFixed
            End Get
        End Property

        Friend Sub AddEvent(ByVal a_Event As [Event])
            m_Events.Add(a_Event)
        End Sub

        ''' <summary>The group's events ([Event] objects) in file order.</summary>
        Public Function GetAllEvents() As ArrayList
            Return New ArrayList(m_Events)
        End Function

    End Class

    ''' <summary>One diagnostic event.</summary>
    Public Class [Event]

        Private m_ID As Integer
        Private m_LabelRef As String

        Friend Sub New(ByVal a_ID As Integer, ByVal a_LabelRef As String)
            m_ID = a_ID
            m_LabelRef = a_LabelRef
        End Sub

        ''' <summary>The bit of the event in its group's detailed status word.</summary>
        Public ReadOnly Property ID() As Integer
            Get
                Return m_ID
            End Get
        End Property

        ''' <summary>The event's text reference ("$key$"; the key without "$" is its dictionary key).</summary>
        Public ReadOnly Property labelRef() As String
            Get
                Return m_LabelRef
            End Get
        End Property

    End Class

End Namespace
