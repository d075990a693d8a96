Imports System.Xml.Serialization
Imports TORTERIO.CBox

''' <summary>
''' The class has no CAD collection and builds HMap objects only, with no palette or drawing.
''' </summary>
Public Class HMapTests

    ''' <summary>
    ''' The fixed name F1 and position Layer1\Grp make the key in Config_readsBackWhatWasWritten
    ''' come out as \Layer1\Grp\F1.
    ''' </summary>
    Private Shared Function Func(ByVal FunctionName As String, Optional ByVal BlockName As String = "", Optional ByVal Lisp As String = "") As HMapDrawFunc
        Return New HMapDrawFunc With {.Name = "F1", .TreePosition = "Layer1\Grp", .FunctionName = FunctionName, .BlockName = BlockName, .LispString = Lisp}
    End Function

    <Fact>
    Public Sub ReadyForSave_needsAKnownFunctionAndWhatItsKindNeeds()
        Assert.True(Func("Linie").isReadyForSave)
        ' Lini is not a known function name, so the function isn't ready.
        Assert.False(Func("Lini").isReadyForSave)
        Assert.False(Func("Block einfügen").isReadyForSave)
        Assert.True(Func("Block einfügen", "Door").isReadyForSave)
        Assert.False(Func("Lisp-Funktion").isReadyForSave)
        Assert.True(Func("Lisp-Funktion", , "(command ""_.LINE"")").isReadyForSave)
        Dim noPosition As HMapDrawFunc = Func("Linie")
        ' A position of only whitespace counts as no position.
        noPosition.TreePosition = " "
        Assert.False(noPosition.isReadyForSave)
    End Sub

    <Fact>
    Public Sub Config_readsBackWhatWasWritten()
        Dim config As New HMapDrawFuncConfig
        config.FunctionsList.Add(Func("Block einfügen", "Door"))
        ' The surrounding spaces are passed in on purpose; they are gone after the round trip, as
        ' the assertions on FilterName and FilterString show.
        config.LayerFilterList.Add(New HMapLayerFilter(" Walls ", "W* "))
        Dim serializer As New XmlSerializer(GetType(HMapDrawFuncConfig))
        Dim text As New StringWriter
        serializer.Serialize(text, config)
        Dim back As HMapDrawFuncConfig = DirectCast(serializer.Deserialize(New StringReader(text.ToString)), HMapDrawFuncConfig)
        Dim f As HMapDrawFunc = DirectCast(back.FunctionsList(0), HMapDrawFunc)
        Assert.Equal("\Layer1\Grp\F1", f.Key)
        Assert.Equal("Door", f.BlockName)
        Dim filter As HMapLayerFilter = DirectCast(back.LayerFilterList(0), HMapLayerFilter)
        Assert.Equal("Walls", filter.FilterName)
        Assert.Equal("W*", filter.FilterString)
    End Sub
End Class
