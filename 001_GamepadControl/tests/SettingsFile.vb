Imports GamepadControl.KeyBinding.Configurations
Imports GamepadControl.KeyBinding.Serialization
Imports DrateVo.Extensions

''' <summary>
''' Writes and reads configurations the way MainWindow's SaveSettings and LoadSettings do.
''' </summary>
Module SettingsFile

    ''' <summary>
    ''' Every configuration is registered in the context before any action is serialized, so a
    ''' ChangeConfigurationAction can write its target's identifier. A target not among
    ''' Configurations makes this throw KeyNotFoundException, as SettingsTests shows. Identifiers
    ''' are numbered from 1 in list order, so saving the same list twice gives equal XML.
    ''' </summary>
    Public Function Save(Configurations As IEnumerable(Of KeyBindingConfiguration)) As XElement
        Dim Context As New SerializationContext
        For Each Configuration As KeyBindingConfiguration In Configurations
            ' SaveSettings takes new identifiers; numbered ones let two saves be compared.
            Context.ReferencableConfigurations.Add(Configuration, New Guid(Context.ReferencableConfigurations.Count + 1, 0, 0, New Byte(7) {}))
        Next
        Return <Settings>
                   <Configurations>
                       <%= Context.ReferencableConfigurations.Select(
                           Function(i) <Configuration Name=<%= i.Key.Name %> Identifier=<%= i.Value %>>
                                           <Actions>
                                               <%= From j In i.Key.Actions Select <BoundAction Input=<%= j.Input %>><%= j.Action.Serialize(Context) %></BoundAction> %>
                                           </Actions>
                                       </Configuration>) %>
                   </Configurations>
               </Settings>
    End Function

    ''' <summary>
    ''' Reads in two passes. The first creates and registers every configuration by its identifier,
    ''' so the second can resolve a ChangeConfigurationAction whose target appears later in the
    ''' file.
    ''' </summary>
    Public Function Load(Data As XElement) As List(Of KeyBindingConfiguration)
        Dim Context As New DeserializationContext
        Dim Loaded As New List(Of Tuple(Of KeyBindingConfiguration, XElement))
        For Each Element In Data.<Configurations>.Elements()
            Dim Configuration As New KeyBindingConfiguration With {.Name = Element.GetAttributeString("Name")}
            Loaded.Add(Tuple.Create(Configuration, Element))
            Context.ReferencableConfigurations.Add(Element.GetAttributeGuid("Identifier"), Configuration)
        Next
        For Each Entry In Loaded
            For Each Definition In Entry.Item2.<Actions>.Elements()
                Entry.Item1.Actions.Add(New BoundAction With {
                    .Input = Definition.GetAttributeEnum(Of GamepadData.GamepadInput)("Input"),
                    .Action = Context.DeserializeAction(Definition.Elements().Single)})
            Next
        Next
        ' Returned in file order, so the indexes match those of the saved list.
        Return Loaded.Select(Function(i) i.Item1).ToList
    End Function

End Module
