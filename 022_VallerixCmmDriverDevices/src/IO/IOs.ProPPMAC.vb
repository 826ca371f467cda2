Imports System.Xml.Serialization
Imports Vallerix.Cmm.Driver.Interface

Namespace IO

Partial Public Class IOs

#Region "Init"

    ''' <summary>
    ''' Builds the full I/O map for this controller. Each plug holds pins keyed by pin number, and
    ''' each pin holds one Input or Output item. The plugs are added to obj.PlugCollection under
    ''' their display Name. Which plugs exist and which aliases and software invert variables are
    ''' filled in depends on swapp.
    ''' </summary>
    Public Shared Function CreateIOsProPPMAC(
                           ByVal swver As Double, _
                           ByVal swapp As Vallerix.Services.AppTypes, _
                           ByVal controller As Vallerix.BrileLin.Driver.Controller) As IOs
        ' The same plugObj, pinObj and item variables are reused for every block below. Each block
        ' must finish its Add calls before the next New replaces the reference.
        Dim obj As New IOs
        ' Declared without New, so plugObj is Nothing until the X51 block assigns the first plug.
        ' From then on it refers to the most recently created plug, even after that plug has been
        ' added to PlugCollection and until the next New Plug replaces it.
        Dim plugObj As Plug
        ' Assigning a new Pin to this variable leaves every pin already stored in a PinsCollection
        ' untouched. A block may therefore overwrite it freely once its Add call has run, but not
        ' before.
        Dim pinObj As Pin
        ' Declared as the IItem interface so that one variable can hold either an Input or an
        ' Output. Every property set below, from Name through Key, is reached through IItem and so
        ' has to exist on that interface.
        Dim item As IItem
        ' The collection must exist before the first plug is added at the end of the X51 block.
        obj.PlugCollection = New Plugs

#Region "X51"

        ' Each plug's Key feeds every pin key and item key built under it. Its Name is used both
        ' as item.Plug and as the key in PlugCollection.
        plugObj = New Plug
        ' Name and Key differ on this plug. "Optional X51" is the PlugCollection key and the text
        ' each item stores in item.Plug, while "X51" is the value passed to Pin.GetKey and
        ' ItemBase.GetKey.
        plugObj.Name = "Optional X51"
        ' The plug keys X51, O, E, J, E1 to E5 and 8IO are all different. Two pins with the same
        ' number on different plugs, such as pin 4 on Emergency and pin 4 on EXE 1, are therefore
        ' passed to the key builders with different plug keys.
        plugObj.Key = "X51"
        ' Pins are added into this collection one by one, so it has to be created before the first
        ' pin of the plug.
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        ' The number set here is used in three places: the pin key, item.Pin and the
        ' PinsCollection key. For this first pin that means Pin.GetKey("X51", 1), item.Pin = 1 and
        ' PinsCollection entry 1.
        pinObj.Number = 1
        ' This must run after Number is set, because the key is built from the plug key and the
        ' pin number.
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        ' Every item gets the same controller instance that was passed in.
        item = New Input(controller)
        ' The names Fault Input 1 to 4 follow pins 1 to 4. Within X51, each item key therefore
        ' differs from the others in both its pin number and its name.
        item.Name = "Fault Input 1"
        ' Type is descriptive text only, and nothing in this method reads it back. The four X51
        ' inputs share the same string.
        item.Type = "Input, 24VDC"
        ' The X51 fault inputs carry a value variable and a software invert variable only; no
        ' hardware invert variable is set for them.
        item.ValueHwVariable = "M3123"
        item.InvertSwVariable = "P3120"
        ' The item keeps its own copy of the pin number and the plug name, so it can be reported
        ' without going back through its Pin and Plug objects.
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        ' This must run after item.Name is final, because the key is built from the plug key, the
        ' pin number and the name. NameAlias is not part of it.
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        ' The pin keeps the item object itself, while the item keeps only the pin number and the
        ' plug name as values. Code that holds only the item can report where it sits but cannot
        ' reach the Pin or Plug objects through item.Pin and item.Plug.
        pinObj.Item = item
        ' Pins are keyed by pin number, so a number must not be used twice within one plug.
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        ' Pin 2 goes through the same steps in the same order as pin 1. Only the number, the name
        ' and the two variables change.
        pinObj.Number = 2
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Fault Input 2"
        item.Type = "Input, 24VDC"
        ' The X51 variables step by 100 from one fault input to the next. Input 1 uses M3123 and
        ' P3120, input 2 uses M3223 and P3220, and so on up to M3423 and P3420 for input 4.
        item.ValueHwVariable = "M3223"
        item.InvertSwVariable = "P3220"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 3
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Fault Input 3"
        item.Type = "Input, 24VDC"
        item.ValueHwVariable = "M3323"
        item.InvertSwVariable = "P3320"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Fault Input 4"
        item.Type = "Input, 24VDC"
        item.ValueHwVariable = "M3423"
        item.InvertSwVariable = "P3420"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        ' The plug is added only after all its pins are filled. PlugCollection is keyed by Name,
        ' so each plug name must be unique in this method.
        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "Optional"

        ' Pins on this plug come in groups with a step of 3. Limit+ uses 1, 4, 7, 10; Ref. Flag
        ' uses 2, 5, 8, 11; Limit- uses 14, 17, 20, 23; the outputs use 15, 18, 21, 24. A new
        ' signal needs a number not already taken here.
        plugObj = New Plug
        ' The plug name "Optional" also becomes item.Plug for all sixteen items on this plug. Any
        ' code that filters items by plug name sees exactly this text.
        plugObj.Name = "Optional"
        ' The one-letter key "O" is what the pin keys and item keys of this plug are built from.
        ' For example, the first pin added here uses Pin.GetKey("O", 2).
        plugObj.Key = "O"
        plugObj.PinsCollection = New Pins

        ' Pins are not added in number order. The pin number is the only key, so the order of the
        ' blocks inside a plug does not matter for lookup.
        pinObj = New Pin
        pinObj.Number = 2
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Flag 1"
        item.Type = "PNP Input, 24VDC"
        ' Ref. Flag n reads P124n and uses the variable four above it as its software invert. Ref.
        ' Flag 1 therefore pairs P1241 with P1245, and Ref. Flag 4 pairs P1244 with P1248.
        item.ValueHwVariable = "P1241"
        item.InvertSwVariable = "P1245"
        ' Unlike X51, these inputs carry both a software and a hardware invert variable.
        item.InvertHwVariable = "M2948"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Flag 2"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1242"
        item.InvertSwVariable = "P1246"
        ' The hardware invert variables M2948 to M2951 belong to Ref. Flag 1 to 4. Together with
        ' M2940 to M2947 on the limit inputs, they form one unbroken run, M2940 to M2951, over the
        ' twelve inputs of this plug.
        item.InvertHwVariable = "M2949"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 8
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Flag 3"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1243"
        item.InvertSwVariable = "P1247"
        item.InvertHwVariable = "M2950"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 11
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Flag 4"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1244"
        item.InvertSwVariable = "P1248"
        item.InvertHwVariable = "M2951"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 1
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        ' Limit+ 1 is added after the four Ref. Flag pins even though its pin number is lower. It
        ' takes pin 1, the start of the step-of-3 group 1, 4, 7, 10.
        item.Name = "Limit+ 1"
        item.Type = "PNP Input, 24VDC"
        ' Limit+ n reads P122n, with P122n plus four as its software invert and M2939 plus n as
        ' its hardware invert. For Limit+ 1 that gives P1221, P1225 and M2940.
        item.ValueHwVariable = "P1221"
        item.InvertSwVariable = "P1225"
        item.InvertHwVariable = "M2940"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Limit+ 2"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1222"
        item.InvertSwVariable = "P1226"
        item.InvertHwVariable = "M2941"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 7
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Limit+ 3"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1223"
        item.InvertSwVariable = "P1227"
        item.InvertHwVariable = "M2942"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 10
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Limit+ 4"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1224"
        item.InvertSwVariable = "P1228"
        item.InvertHwVariable = "M2943"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 14
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        ' The Limit- group starts at pin 14 and steps by 3 up to pin 23. Between them, pins 15,
        ' 18, 21 and 24 go to the outputs, while 13, 16, 19 and 22, like 3, 6, 9 and 12, are not
        ' used on this plug.
        item.Name = "Limit- 1"
        item.Type = "PNP Input, 24VDC"
        ' Limit- n reads P123n, with P123n plus four as its software invert and M2943 plus n as
        ' its hardware invert. Limit- 1 therefore uses P1231, P1235 and M2944.
        item.ValueHwVariable = "P1231"
        item.InvertSwVariable = "P1235"
        item.InvertHwVariable = "M2944"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 17
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Limit- 2"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1232"
        item.InvertSwVariable = "P1236"
        item.InvertHwVariable = "M2945"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 20
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Limit- 3"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1233"
        item.InvertSwVariable = "P1237"
        item.InvertHwVariable = "M2946"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 23
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Limit- 4"
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "P1234"
        item.InvertSwVariable = "P1238"
        item.InvertHwVariable = "M2947"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        ' Each output takes the pin right after a Limit- pin: 14 is followed by 15, 17 by 18, 20
        ' by 21 and 23 by 24.
        pinObj.Number = 15
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        ' The four outputs on this plug each have a separate ValueSwVariable next to
        ' ValueHwVariable, and ValueHwLowLevel is set to 1 on each of them.
        item = New Output(controller)
        item.Name = "Output 1"
        item.Type = "NPN Output, 24VDC/1.0A"
        ' Output n uses M765 plus n as ValueHwVariable and the variable four above that as
        ' ValueSwVariable. Output 1 pairs M766 with M770, and Output 4 pairs M769 with M773.
        item.ValueHwVariable = "M766"
        item.ValueSwVariable = "M770"
        ' The software invert variables P215 to P218 and the hardware invert variables M2968 to
        ' M2971 are assigned one each, in the order Output 1 to Output 4.
        item.InvertSwVariable = "P215"
        item.InvertHwVariable = "M2968"
        ' ValueHwLowLevel is set on the four outputs of this plug but not on its twelve inputs,
        ' which keep whatever default Input gives them.
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 18
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Output 2"
        item.Type = "NPN Output, 24VDC/1.0A"
        item.ValueHwVariable = "M767"
        item.ValueSwVariable = "M771"
        item.InvertSwVariable = "P216"
        item.InvertHwVariable = "M2969"
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 21
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Output 3"
        item.Type = "NPN Output, 24VDC/1.0A"
        item.ValueHwVariable = "M768"
        item.ValueSwVariable = "M772"
        item.InvertSwVariable = "P217"
        item.InvertHwVariable = "M2970"
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 24
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Output 4"
        item.Type = "NPN Output, 24VDC/1.0A"
        item.ValueHwVariable = "M769"
        item.ValueSwVariable = "M773"
        item.InvertSwVariable = "P218"
        item.InvertHwVariable = "M2971"
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "Emergency"

        ' On this plug the voltage-free contacts set InvertSwVariable to Nothing explicitly, and
        ' all items set ValueHwLowLevel to 1.
        plugObj = New Plug
        ' This plug holds two kinds of items: PNP outputs for the air valve and the two brakes,
        ' and voltage-free contact inputs for the air sensor, the emergency limits and the two
        ' external emergency inputs.
        plugObj.Name = "Emergency"
        ' The key "E" differs from the EXE keys E1 to E5 further down. Emergency pin 4 and EXE 1
        ' pin 4 are therefore passed to Pin.GetKey with different plug keys.
        plugObj.Key = "E"
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        ' The pin numbers on this plug are 6, 22, 16, 20, 4, 17, 5, 15, 14 and 24. Each is used
        ' once, so no two pins share a PinsCollection key.
        pinObj.Number = 6
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Air valve"
        ' Only rowaprolite_main gets the alias and the software invert variable. For other app
        ' types InvertSwVariable stays at the Output default. The key still comes from Name, so it
        ' is the same for every app type.
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Air valve Main"
            ' P2996 comes directly after P2980 to P2995, which the 8 IN / 8 OUT items use under
            ' the same rowaprolite_main condition. For that app type, the software invert
            ' variables form one run from P2980 to P2996.
            item.InvertSwVariable = "P2996"
        End If
        ' Type, the value variable, the hardware invert variable and ValueHwLowLevel are set after
        ' the If block, so they are the same for every app type.
        item.Type = "PNP Output, 24VDC/0.5A"
        item.ValueHwVariable = "M967"
        ' The three outputs on this plug use the hardware invert variables M2973, M2974 and M2975,
        ' in the order Air valve, Brake 1, Brake 2.
        item.InvertHwVariable = "M2973"
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 22
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Brake 1"
        item.Type = "PNP Output, 24VDC/0.5A"
        ' Brake 1 and Brake 2 read M962 and M963 and use P392 and P393 as their software invert.
        ' Unlike on the Air valve, their software invert variable is set for every app type.
        item.ValueHwVariable = "M962"
        item.InvertSwVariable = "P392"
        item.InvertHwVariable = "M2974"
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 16
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        ' This is an Input, while the items on pins 6, 22 and 20 of the same plug are outputs. The
        ' item variable therefore holds a different class from one block to the next.
        item = New Input(controller)
        ' Both branches set the same Name, so the pin key and the item key do not depend on swapp;
        ' only NameAlias changes.
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.Name = "Air sensor"
            item.NameAlias = "Emerg LIM Z2 + Air sensor Main"
        Else
            item.Name = "Air sensor"
        End If
        item.Type = "Voltage-free contact"
        ' The voltage-free contacts on this plug read M976 here and M841 to M844, M1040 and M1048
        ' below. None of them gets a hardware invert variable.
        item.ValueHwVariable = "M976"
        ' Nothing is set explicitly, so this contact has no software invert variable for any app
        ' type.
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 20
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Brake 2"
        item.Type = "PNP Output, 24VDC/0.5A"
        item.ValueHwVariable = "M963"
        item.InvertSwVariable = "P393"
        item.InvertHwVariable = "M2975"
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        ' Emerg LIM X, Y, Z and R sit on pins 4, 17, 5 and 15 and read M841, M842, M843 and M844
        ' in that order. The variables follow the order of the names, not the order of the pin
        ' numbers.
        item.Name = "Emerg LIM X"
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M841"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 17
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Emerg LIM Y"
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M842"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Emerg LIM Z"
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M843"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 15
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Emerg LIM R"
        ' The alias applies only to rowaprolite_main. It matches the alias text used on the Air
        ' sensor pin above, which combines this contact with the air sensor.
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Emerg LIM Z2"
        End If
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M844"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 14
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        ' The two external emergency inputs read M1040 on pin 14 and M1048 on pin 24. Neither gets
        ' a NameAlias for any app type.
        item.Name = "Emerg Ext 1"
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M1040"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 24
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Emerg Ext 2"
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M1048"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "Joystick"

        ' Joystick items mix an input without ValueHwLowLevel, an output, and voltage-free
        ' emergency contacts with level 1.
        plugObj = New Plug
        plugObj.Name = "Joystick"
        ' The key "J" feeds the keys of all five items on this plug, including the one whose pin
        ' number is never set.
        plugObj.Key = "J"
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        ' Pin 25 is the highest pin number used anywhere in this method. Every other plug stays at
        ' 24 or below.
        pinObj.Number = 25
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        ' ValueHwLowLevel is not set here, so this input keeps whatever default Input gives it.
        item = New Input(controller)
        item.Name = "Slow/fast"
        item.Type = "PNP Input, 24VDC"
        ' Slow/fast reads M977, between M976 of the Air sensor and M978 of Emerg in 1. It has no
        ' invert variable of either kind.
        item.ValueHwVariable = "M977"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 18
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        ' Terminal out 1 is the only output on this plug. It reads M964, and its software invert
        ' variable is cleared to Nothing, as on the contacts around it.
        item.Name = "Terminal out 1"
        item.Type = "PNP Output, 24VDC"
        item.ValueHwVariable = "M964"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 24
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Emerg in 1"
        ' The alias is set for every app type here, unlike the swapp-dependent aliases on the
        ' other plugs.
        item.NameAlias = "Emerg Joy 1"
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M978"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 12
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Emerg in 2"
        ' Emerg in 2 gets the alias Emerg Joy 2 for every app type, as Emerg in 1 does. Its keys
        ' are still built from the Name "Emerg in 2".
        item.NameAlias = "Emerg Joy 2"
        item.Type = "Voltage-free contact"
        ' Emerg in 2 reads M813, while Emerg in 1 reads M978.
        item.ValueHwVariable = "M813"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        ' Number is never set on this pin object, so its pin key, its item key and its entry in
        ' PinsCollection all use the default number of Pin. item.Pin is set to 0 directly.
        pinObj = New Pin
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        ' Emerg power reads M1041. That lies between M1040 of Emerg Ext 1 and the M1042 and M1043
        ' used by the internal relay inputs further down.
        item.Name = "Emerg power"
        item.Type = "Voltage-free contact"
        item.ValueHwVariable = "M1041"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        ' The PinsCollection key here is whatever Number a new Pin holds. A second pin on this
        ' plug that was also left without a number would be added under that same key.
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "EXE 1"

        ' EXE 1 to EXE 4 share one layout: readhead limit on pin 10, limit P on 11, fail on 3,
        ' then A on 6, B on 5 and the reference mark on 4. Only the variables and the number
        ' suffix in the names change.
        plugObj = New Plug
        ' EXE 1 is stored under the name "EXE 1" and builds its keys from "E1". EXE 2 to EXE 5
        ' follow the same pairing, each with its own digit.
        plugObj.Name = "EXE 1"
        plugObj.Key = "E1"
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        pinObj.Number = 10
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        ' For n from 1 to 3, Readhead Limit n on EXE n reads P125n, with P125n plus four as its
        ' software invert and M2955 plus n as its hardware invert. For EXE 1 this gives P1251,
        ' P1255 and M2956.
        item.Name = "Readhead Limit 1"
        item.Type = "NPN Input, TTL Level"
        ' The readhead limit inputs read a P variable and carry both a software and a hardware
        ' invert variable.
        item.ValueHwVariable = "P1251"
        item.InvertSwVariable = "P1255"
        item.InvertHwVariable = "M2956"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 11
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        ' Readhead LimitP n follows the same scheme ten higher: P126n, with P126n plus four as its
        ' software invert and M2959 plus n as its hardware invert. EXE 1 therefore uses P1261,
        ' P1265 and M2960.
        item.Name = "Readhead LimitP 1"
        item.Type = "NPN Input, TTL Level"
        item.ValueHwVariable = "P1261"
        item.InvertSwVariable = "P1265"
        item.InvertHwVariable = "M2960"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 3
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 1"
        item.Type = "NPN Input, TTL Level"
        ' EXE Fail has a hardware invert variable but no software one; InvertSwVariable is set to
        ' Nothing.
        item.ValueHwVariable = "M821"
        item.InvertSwVariable = Nothing
        ' EXE Fail 1 to 4 read M821 to M824 and use the hardware invert variables M2952 to M2955,
        ' one per plug in plug order.
        item.InvertHwVariable = "M2952"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 6
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input A 1"
        ' The RS422 signals A, B and reference mark carry no invert variable at all.
        item.Type = "RS422, TTL"
        ' For n from 1 to 4, the A, B and reference mark inputs on EXE n read M3n17, M3n18 and
        ' M3n19. Here that gives M3117, M3118 and M3119.
        item.ValueHwVariable = "M3117"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input B 1"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3118"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Mark 1"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3119"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "EXE 2"

        ' EXE 2 repeats the EXE 1 blocks with the digit 2 in every name and its variables one step
        ' further along each run. The pin numbers are the same as on EXE 1.
        plugObj = New Plug
        plugObj.Name = "EXE 2"
        ' The key E2 is what keeps these pin keys and item keys apart from those of EXE 1, because
        ' the pin numbers repeat.
        plugObj.Key = "E2"
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        pinObj.Number = 10
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Readhead Limit 2"
        item.Type = "NPN Input, TTL Level"
        ' P1252, P1256 and M2957 follow the Readhead Limit pattern for n = 2.
        item.ValueHwVariable = "P1252"
        item.InvertSwVariable = "P1256"
        item.InvertHwVariable = "M2957"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 11
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Readhead LimitP 2"
        item.Type = "NPN Input, TTL Level"
        item.ValueHwVariable = "P1262"
        item.InvertSwVariable = "P1266"
        item.InvertHwVariable = "M2961"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 3
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 2"
        item.Type = "NPN Input, TTL Level"
        ' M822 and M2953 are the second members of the EXE Fail runs M821 to M824 and M2952 to
        ' M2955.
        item.ValueHwVariable = "M822"
        item.InvertSwVariable = Nothing
        item.InvertHwVariable = "M2953"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 6
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input A 2"
        item.Type = "RS422, TTL"
        ' M3217, M3218 and M3219 follow the A, B and reference mark pattern for n = 2.
        item.ValueHwVariable = "M3217"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input B 2"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3218"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Mark 2"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3219"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "EXE 3"

        ' EXE 3 uses the same pins again, and its variables take the third position in each run.
        plugObj = New Plug
        plugObj.Name = "EXE 3"
        plugObj.Key = "E3"
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        pinObj.Number = 10
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Readhead Limit 3"
        item.Type = "NPN Input, TTL Level"
        ' For n = 3, the Readhead Limit pattern gives P1253, P1257 and M2958.
        item.ValueHwVariable = "P1253"
        item.InvertSwVariable = "P1257"
        item.InvertHwVariable = "M2958"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 11
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Readhead LimitP 3"
        item.Type = "NPN Input, TTL Level"
        item.ValueHwVariable = "P1263"
        item.InvertSwVariable = "P1267"
        item.InvertHwVariable = "M2962"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 3
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 3"
        item.Type = "NPN Input, TTL Level"
        ' M823 and M2954 are the third members of the EXE Fail runs.
        item.ValueHwVariable = "M823"
        item.InvertSwVariable = Nothing
        item.InvertHwVariable = "M2954"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 6
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input A 3"
        item.Type = "RS422, TTL"
        ' M3317 to M3319 follow the A, B and reference mark pattern for n = 3.
        item.ValueHwVariable = "M3317"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input B 3"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3318"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Mark 3"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3319"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "EXE 4"

        'For PPMAC 2.0 / PP4 (Pendant V4)
        plugObj = New Plug
        ' EXE 4 differs from EXE 1 to 3 on pin 10. ValueHwVariable is an M variable here, and the
        ' P variable that EXE 1 to 3 use as ValueHwVariable is set as ValueSwVariable instead.
        plugObj.Name = "EXE 4"
        ' The key E4 keeps these keys apart from EXE 1 to 3, even though the pin numbers repeat.
        plugObj.Key = "E4"
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        pinObj.Number = 10
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Readhead Limit 4"
        item.Type = "NPN Input, TTL Level"
        item.ValueHwVariable = "M764"
        item.ValueSwVariable = "P1254"
        ' The software and hardware invert variables still follow the EXE 1 to 3 pattern for n =
        ' 4, giving P1258 and M2959.
        item.InvertSwVariable = "P1258"
        item.InvertHwVariable = "M2959"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 11
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Readhead LimitP 4"
        item.Type = "NPN Input, TTL Level"
        ' Pin 11 on EXE 4 uses the same split as pin 10. ValueHwVariable is M3416, and P1264,
        ' which the LimitP pattern would give as the value, is set as ValueSwVariable.
        item.ValueHwVariable = "M3416"
        item.ValueSwVariable = "P1264"
        item.InvertSwVariable = "P1268"
        item.InvertHwVariable = "M2963"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 3
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 4"
        item.Type = "NPN Input, TTL Level"
        ' M824 and M2955 close the EXE Fail runs that started at M821 and M2952 on EXE 1.
        item.ValueHwVariable = "M824"
        item.InvertSwVariable = Nothing
        item.InvertHwVariable = "M2955"
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 6
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input A 4"
        item.Type = "RS422, TTL"
        ' M3417 to M3419 follow the A, B and reference mark pattern for n = 4, with M3416 from pin
        ' 11 directly before them.
        item.ValueHwVariable = "M3417"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Input B 4"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3418"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "Ref. Mark 4"
        item.Type = "RS422, TTL"
        item.ValueHwVariable = "M3419"
        item.InvertSwVariable = Nothing
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "EXE 5"

        ' EXE 5 exists only for prota_main and rowaprolite_main. For any other app type
        ' PlugCollection has no "EXE 5" entry, so code that looks it up by name must handle its
        ' absence.
        If swapp = Services.AppTypes.prota_main Or swapp = Services.AppTypes.rowaprolite_main Then

            ' Inside the If, the plug is built exactly like the others. For any other app type,
            ' plugObj keeps referring to EXE 4 until the 8 IN / 8 OUT block replaces it.
            plugObj = New Plug
            plugObj.Name = "EXE 5"
            ' The key E5 completes the series E1 to E5 and is only used when the condition above
            ' holds.
            plugObj.Key = "E5"
            plugObj.PinsCollection = New Pins

            'For PPMAC 2.0 / PP4 (Pendant V4)

            pinObj = New Pin
            pinObj.Number = 10
            pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
            item = New Input(controller)
            item.Name = "Readhead Limit 5"
            item.Type = "NPN Input, TTL Level"
            ' Unlike EXE 1 to 4, the EXE 5 readhead inputs have no hardware invert variable.
            item.ValueHwVariable = "P2015"
            ' Here the value and software invert variables sit next to each other, P2015 with
            ' P2016 and then P2017 with P2018 on pin 11, rather than four apart as on EXE 1 to 4.
            item.InvertSwVariable = "P2016"
            item.Pin = pinObj.Number
            item.Plug = plugObj.Name
            item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
            pinObj.Item = item
            plugObj.PinsCollection.Add(pinObj.Number, pinObj)

            pinObj = New Pin
            pinObj.Number = 11
            pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
            item = New Input(controller)
            item.Name = "Readhead LimitP 5"
            item.Type = "NPN Input, TTL Level"
            item.ValueHwVariable = "P2017"
            item.InvertSwVariable = "P2018"
            item.Pin = pinObj.Number
            item.Plug = plugObj.Name
            item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
            pinObj.Item = item
            plugObj.PinsCollection.Add(pinObj.Number, pinObj)

            pinObj = New Pin
            pinObj.Number = 3
            pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
            item = New Input(controller)
            item.Name = "EXE Fail 5"
            item.Type = "NPN Input, TTL Level"
            ' EXE 5 Fail has neither a software nor a hardware invert variable, unlike EXE Fail 1
            ' to 4.
            item.ValueHwVariable = "M826"
            item.InvertSwVariable = Nothing
            item.Pin = pinObj.Number
            item.Plug = plugObj.Name
            item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
            pinObj.Item = item
            plugObj.PinsCollection.Add(pinObj.Number, pinObj)

            pinObj = New Pin
            pinObj.Number = 6
            pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
            item = New Input(controller)
            item.Name = "Input A 5"
            item.Type = "RS422, TTL"
            ' The A, B and reference mark inputs on EXE 5 read M3617, M3618 and M3619.
            item.ValueHwVariable = "M3617"
            item.InvertSwVariable = Nothing
            item.Pin = pinObj.Number
            item.Plug = plugObj.Name
            item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
            pinObj.Item = item
            plugObj.PinsCollection.Add(pinObj.Number, pinObj)

            pinObj = New Pin
            pinObj.Number = 5
            pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
            item = New Input(controller)
            item.Name = "Input B 5"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3618"
            item.InvertSwVariable = Nothing
            item.Pin = pinObj.Number
            item.Plug = plugObj.Name
            item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
            pinObj.Item = item
            plugObj.PinsCollection.Add(pinObj.Number, pinObj)

            pinObj = New Pin
            pinObj.Number = 4
            pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
            item = New Input(controller)
            item.Name = "Ref. Mark 5"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3619"
            item.InvertSwVariable = Nothing
            item.Pin = pinObj.Number
            item.Plug = plugObj.Name
            item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
            pinObj.Item = item
            plugObj.PinsCollection.Add(pinObj.Number, pinObj)

            obj.PlugCollection.Add(plugObj.Name, plugObj)

        End If

#End Region

#Region "8 IN / 8 OUT"

        ' Inputs In 1 to In 8 sit on pins 1, 2, 4, 5, 7, 8, 10, 11, and outputs Out 1 to Out 8 sit
        ' on pins 14 to 23 without 19 and 22. Every item on this plug sets ValueHwLowLevel to 0,
        ' where the emergency and PICS items use 1.
        plugObj = New Plug
        ' This name, with its spaces and slash, is used only as the PlugCollection key and as
        ' item.Plug. The key builders receive "8IO" instead.
        plugObj.Name = "8 IN / 8 OUT"
        ' Keys on this plug are built from "8IO", so the first pin key here comes from
        ' Pin.GetKey("8IO", 1).
        plugObj.Key = "8IO"
        plugObj.PinsCollection = New Pins

        pinObj = New Pin
        pinObj.Number = 1
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 1"
        ' Only rowaprolite_main gets the alias and the software invert variable. The hardware
        ' invert variable is set for every app type. Keys come from the generic Name "In 1", so
        ' they do not change with swapp.
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Door(1) closed"
            ' The software invert variables of this plug run from P2980 for In 1 to P2995 for Out
            ' 8, one per item in pin order. All of them are set only inside the rowaprolite_main
            ' branch.
            item.InvertSwVariable = "P2980"
        End If
        item.Type = "PNP Input, 24VDC"
        ' The inputs read M138 to M145 for In 1 to In 8, while the outputs further down read M130
        ' to M137. The outputs hold the lower eight M variables of the sixteen.
        item.ValueHwVariable = "M138"
        ' The hardware invert variables on this plug run in pin order from In 1 to Out 8.
        item.InvertHwVariable = "M3000"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 2
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 2"
        If swapp = Services.AppTypes.rowaprolite_main Then
            ' Under rowaprolite_main, In 1 and In 2 carry the closed and open aliases for door 1,
            ' and In 3 and In 4 carry the same pair for door 2.
            item.NameAlias = "Door(1) open"
            item.InvertSwVariable = "P2981"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M139"
        item.InvertHwVariable = "M3001"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 3"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Door(2) closed"
            item.InvertSwVariable = "P2982"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M140"
        item.InvertHwVariable = "M3002"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 4"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Door(2) open"
            item.InvertSwVariable = "P2983"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M141"
        item.InvertHwVariable = "M3003"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 7
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 5"
        If swapp = Services.AppTypes.rowaprolite_main Then
            ' Under rowaprolite_main, In 5 to In 8 get the aliases Key switch, Air sensor Clamp,
            ' Doors error and Radiation. For other app types their NameAlias keeps whatever
            ' default Input gives it.
            item.NameAlias = "Key switch"
            item.InvertSwVariable = "P2984"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M142"
        item.InvertHwVariable = "M3004"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 8
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 6"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Air sensor Clamp"
            item.InvertSwVariable = "P2985"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M143"
        item.InvertHwVariable = "M3005"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 10
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 7"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Doors error"
            item.InvertSwVariable = "P2986"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M144"
        item.InvertHwVariable = "M3006"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 11
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Input(controller)
        item.Name = "In 8"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Radiation"
            item.InvertSwVariable = "P2987"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M145"
        item.InvertHwVariable = "M3007"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 14
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 1"
        ' Outputs on this plug follow the same pattern as the inputs: an alias and a software
        ' invert variable only under rowaprolite_main.
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Door(1) cmd"
            item.InvertSwVariable = "P2988"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M130"
        item.InvertHwVariable = "M3008"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 15
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 2"
        If swapp = Services.AppTypes.rowaprolite_main Then
            ' Out 1 and Out 2 carry the door command aliases that go with the door inputs In 1 to
            ' In 4.
            item.NameAlias = "Door(2) cmd"
            item.InvertSwVariable = "P2989"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M131"
        item.InvertHwVariable = "M3009"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 16
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 3"
        If swapp = Services.AppTypes.rowaprolite_main Then
            ' Out 3 and Out 4 are the last items on this plug with an alias. Out 5 to Out 8 get
            ' only the software invert variable.
            item.NameAlias = "FW running"
            item.InvertSwVariable = "P2990"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M132"
        item.InvertHwVariable = "M3010"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 17
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 4"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.NameAlias = "Cabin light"
            item.InvertSwVariable = "P2991"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M133"
        item.InvertHwVariable = "M3011"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 18
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 5"
        ' Out 5 to Out 8 get a software invert variable under rowaprolite_main but no alias, so
        ' they are shown under their generic names.
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.InvertSwVariable = "P2992"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M134"
        item.InvertHwVariable = "M3012"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        ' Pins 19 and 22 are skipped between the outputs, so Out 6 sits on pin 20 and Out 8 on pin
        ' 23.
        pinObj.Number = 20
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 6"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.InvertSwVariable = "P2993"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M135"
        item.InvertHwVariable = "M3013"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 21
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 7"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.InvertSwVariable = "P2994"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M136"
        item.InvertHwVariable = "M3014"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 23
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "Out 8"
        If swapp = Services.AppTypes.rowaprolite_main Then
            item.InvertSwVariable = "P2995"
        End If
        item.Type = "PNP Input, 24VDC"
        item.ValueHwVariable = "M137"
        item.InvertHwVariable = "M3015"
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "PICS"

        ' The PICS items set Type to Nothing. All of them except SYNC are outputs with
        ' ValueHwLowLevel 1.
        plugObj = New Plug
        ' Every PICS item stores "PICS" as item.Plug, and the plug is found in PlugCollection
        ' under that same name.
        plugObj.Name = "PICS"
        plugObj.Key = ""
        plugObj.PinsCollection = New Pins
        pinObj = New Pin
        ' The PICS pins are 1, 2, 4, 6, 7, 8 and 9 for the outputs and 5 for SYNC, each used once.
        ' Pin 3 is not used.
        pinObj.Number = 1
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "EMERG"
        item.Type = Nothing
        ' For EMERG, PPOFF, ERROR and HALT, the software value variable is eight above the
        ' hardware one. For example, EMERG pairs M988 with M996, and PPOFF pairs M984 with M992.
        item.ValueHwVariable = "M988"
        ' Each PICS output except READ has a separate ValueSwVariable next to its ValueHwVariable.
        item.ValueSwVariable = "M996"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 2
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "PPOFF"
        item.Type = Nothing
        item.ValueHwVariable = "M984"
        item.ValueSwVariable = "M992"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 4
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "ERROR"
        item.Type = Nothing
        item.ValueHwVariable = "M987"
        item.ValueSwVariable = "M995"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 6
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "HALT"
        item.Type = Nothing
        item.ValueHwVariable = "M986"
        item.ValueSwVariable = "M994"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 7
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "PDAMP"
        item.Type = Nothing
        ' PDAMP pairs the hardware variable M985 with the software variable M915.
        item.ValueHwVariable = "M985"
        item.ValueSwVariable = "M915"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        'For PPMAC 2.0 / PP4 (Pendant V4)
        pinObj = New Pin
        pinObj.Number = 8
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "LED OFF"
        item.Type = Nothing
        item.ValueHwVariable = "M991"
        ' LED OFF uses a P variable as its software value, where the other PICS outputs use M
        ' variables.
        item.ValueSwVariable = "P297"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 9
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        item = New Output(controller)
        item.Name = "READ"
        item.Type = Nothing
        item.ValueHwVariable = "M997"
        ' READ has no software value variable, only the hardware one.
        item.ValueSwVariable = Nothing
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        pinObj = New Pin
        pinObj.Number = 5
        pinObj.Key = Pin.GetKey(plugObj.Key, pinObj.Number)
        ' SYNC is the only input on this plug, and the only PICS item with ValueHwLowLevel 0.
        item = New Input(controller)
        item.Name = "SYNC"
        item.Type = Nothing
        ' SYNC reads M311 and, like READ, sets its software value variable to Nothing.
        item.ValueHwVariable = "M311"
        item.ValueSwVariable = Nothing
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 0
        item.Pin = pinObj.Number
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)
        pinObj.Item = item
        plugObj.PinsCollection.Add(pinObj.Number, pinObj)

        ' After this Add, plugObj still refers to the PICS plug and pinObj to its pin 5, and the
        ' Rowa built-in items below read both variables.
        obj.PlugCollection.Add(plugObj.Name, plugObj)

#End Region

#Region "Rowa built-in"

        ' No New Plug or New Pin runs in this region, so plugObj and pinObj still refer to the
        ' PICS plug and the SYNC pin. item.Plug becomes "PICS", and each key is built from the
        ' PICS key, pin number 5 and the item name, while item.Pin is set to 0.
        item = New Input(controller)
        item.Name = "PRO Relais"
        item.Type = "Internal signal"
        ' PRO Relais reads M1043 and BASE Relais reads M1042, next to M1040 and M1041 used by
        ' Emerg Ext 1 and Emerg power.
        item.ValueHwVariable = "M1043"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)

        item = New Input(controller)
        item.Name = "BASE Relais"
        item.Type = "Internal signal"
        item.ValueHwVariable = "M1042"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)

        item = New Output(controller)
        item.Name = "Override"
        item.Type = "Internal signal"
        ' Override is an output that reads M966, next to M967 of the Air valve.
        item.ValueHwVariable = "M966"
        item.InvertSwVariable = Nothing
        item.ValueHwLowLevel = 1
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)

        ' The two overtorque outputs read M743 and M747. They set their software value variable to
        ' Nothing and leave ValueHwLowLevel at the Output default.
        item = New Output(controller)
        item.Name = "D Overtorque"
        item.Type = Nothing
        item.ValueHwVariable = "M743"
        item.ValueSwVariable = Nothing
        item.InvertSwVariable = Nothing
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)

        item = New Output(controller)
        item.Name = "E Overtorque"
        item.Type = Nothing
        item.ValueHwVariable = "M747"
        item.ValueSwVariable = Nothing
        item.InvertSwVariable = Nothing
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)

        item = New Output(controller)
        item.Name = "D axis enabled"
        item.Type = Nothing
        item.ValueHwVariable = "M740"
        ' The axis-enabled outputs use the same variable for both the hardware and the software
        ' value: M740 for D and M744 for E.
        item.ValueSwVariable = "M740"
        item.InvertSwVariable = Nothing
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)

        item = New Output(controller)
        item.Name = "E axis enabled"
        item.Type = Nothing
        item.ValueHwVariable = "M744"
        item.ValueSwVariable = "M744"
        item.InvertSwVariable = Nothing
        item.Pin = 0
        item.Plug = plugObj.Name
        item.Key = ItemBase.GetKey(plugObj.Key, pinObj.Number, item.Name)

#End Region

        ' The result holds only the plugs added above. Which plugs it contains depends on swapp
        ' through the EXE 5 condition.
        Return obj
    End Function


#End Region


End Class
End Namespace
