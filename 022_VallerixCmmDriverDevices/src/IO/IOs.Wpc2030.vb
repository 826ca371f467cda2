' Builds one IOs object that maps the WPC2030's connectors as a tree: the IOs holds a collection
' of plugs, each plug holds a collection of pins keyed by pin number, and each pin carries one
' Input or Output item. Every item is constructed with the same controller argument, so all of
' them share it. For each pin the code creates the Pin, sets its number, derives its key, builds
' and fills the item, links the item to the pin and adds the pin to its plug. A plug joins the IOs
' collection, keyed by its name, only after all its pins are in. Eight plugs are built in a fixed
' order, and the finished object is returned.
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.Cmm.Driver.Interface.IO
Imports System.Xml.Serialization

Namespace IO
Partial Public Class IOs
    Implements IIOs

    'WPC2030
    Public Shared Function CreateIOsWpc2030(ByVal controller As BrileLin.Driver.Controller) As IOs

        ' From here on, IOs in this method names this local instance, so IOs.PlugCollection below
        ' refers to this object's collection.
        Dim IOs As New IOs
        ' item is typed as the common IItem interface, so Name, Pin, Plug and Key are set
        ' directly. Input- or Output-specific settings go through a CType to IInput or IOutput,
        ' which raises InvalidCastException at run time if the object does not implement that
        ' interface.
        Dim item As IItem
        ' newPin and item are reused for every pin. Each block first assigns a fresh New Pin and a
        ' fresh New Input or New Output, so pins already stored in a collection are not touched by
        ' later blocks.
        Dim newPin As Pin

        ' Created before any plug is added. All eight plugs built below go into this one
        ' collection, keyed by plug name.
        IOs.PlugCollection = New Plugs

        'Plug "Optional"
        Dim plug1 As New Plug
        ' Plug name and plug key play different roles. The name is the key in PlugCollection and
        ' is copied into each item's Plug property. The short key "O" is what Pin.GetKey and
        ' ItemBase.GetKey combine with the pin number.
        plug1.Name = "Optional"
        plug1.Key = "O"
        ' Each plug gets its own new Pins collection, so pin numbers only need to be distinct
        ' within one plug. Pin 18, for example, is used both here and on the Joystick plug.
        plug1.PinsCollection = New Pins

        'Inputs
        newPin = New Pin
        ' Number is set before the key because Pin.GetKey receives newPin.Number. Moving this line
        ' below the key would build the key from the pin's unset number.
        newPin.Number = 2
        ' The pin key combines plug key and number. The same number on two plugs, such as pin 10
        ' on EXE 1 to EXE 4, is therefore keyed with different plug keys, "E1" to "E4".
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        ' Every item receives the same controller reference that was passed into this method.
        ' Nothing in this method checks that reference for Nothing.
        item = New Input(controller)
        item.Name = "Ref. Flag 1"
        ' The type text is a descriptive string stored on the item. It is reached through the
        ' IInput cast, like the other input-specific settings.
        CType(item, IInput).Type = "PNP Input, 24VDC"
        ' The hardware variable strings of the four reference-flag inputs run M301, M302, M303 and
        ' M304 in channel order, matching the names Ref. Flag 1 to 4.
        CType(item, IInput).ValueHwVariable = "M301"
        ' InvertSwVariable is explicitly Nothing on every input in this method. Only the four
        ' outputs on this Optional plug get a value for it, P215 to P218.
        CType(item, IInput).InvertSwVariable = Nothing
        ' item.Pin and item.Plug repeat the pin number and plug name on the item itself. Code
        ' holding only the item can therefore tell where it is wired without walking back through
        ' the Pins and Plugs collections.
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        ' The item key is built from plug key, pin number and item name, so for a fixed plug and
        ' pin, renaming the item changes its key. The name must be set before this line, as it is
        ' in every block.
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        ' Links the filled item to its pin. The pin is stored in the plug only on the next line,
        ' so each pin added below already carries its item.
        newPin.Item = item
        ' Pins are keyed by pin number, not by Pin.Key. Within this plug the numbers 2, 5, 8, 11,
        ' 1, 4, 7, 10, 14, 17, 20, 23, 15, 18, 21 and 24 are all distinct, so each pin gets its
        ' own entry.
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        ' Channels in each group sit three pins apart: ref. flags on 2, 5, 8, 11; limit+ on 1, 4,
        ' 7, 10; limit- on 14, 17, 20, 23. Channel n of a group is at the group's start pin plus 3
        ' times (n minus 1). For example, Limit- 3 is at 14 + 3 × 2 = 20.
        newPin.Number = 5
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Ref. Flag 2"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M302"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 8
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Ref. Flag 3"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M303"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 11
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Ref. Flag 4"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M304"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)

        newPin = New Pin
        ' Same input pattern as the reference flags, but with Type "Digital Input, 24VDC" and
        ' hardware variables M321 to M324. Like the flags, these inputs set no ValueHwLowLevel, so
        ' they keep whatever value the Input constructor gives.
        newPin.Number = 1
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit+ 1"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M321"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 4
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit+ 2"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M322"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 7
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit+ 3"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M323"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 10
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit+ 4"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M324"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        ' The limit- hardware variables continue at M331 to M334. The three input groups on this
        ' plug therefore use the runs M301–M304, M321–M324 and M331–M334.
        newPin.Number = 14
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit- 1"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M331"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 17
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit- 2"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M332"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 20
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit- 3"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M333"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 23
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Limit- 4"
        CType(item, IInput).Type = "Digital Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M334"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)

        'Outputs
        newPin = New Pin
        ' The outputs sit on pins 15, 18, 21 and 24, again three apart. Each lies one above a
        ' limit- input on 14, 17, 20 and 23.
        newPin.Number = 15
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        ' New Output instead of New Input. Otherwise the block has the same shape, with the
        ' output-specific settings going through a CType to IOutput.
        item = New Output(controller)
        item.Name = "Output 1"
        CType(item, IOutput).Type = "Digital Output, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M766"
        ' No input in this method sets ValueSwVariable to a value, but these outputs carry a
        ' software variable next to the hardware one. Channel n uses hardware M766 to M769,
        ' software M770 to M773 and invert P215 to P218, each advancing by one per channel.
        CType(item, IOutput).ValueSwVariable = "M770"
        CType(item, IOutput).InvertSwVariable = "P215"
        ' ValueHwLowLevel is 1 for the four outputs on this plug, the Joystick output and every
        ' PICS output. It is 0 on the 8 IN / 8 OUT plug and on the SYNC input.
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 18
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Output 2"
        CType(item, IOutput).Type = "Digital Output, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M767"
        CType(item, IOutput).ValueSwVariable = "M771"
        CType(item, IOutput).InvertSwVariable = "P216"
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 21
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Output 3"
        CType(item, IOutput).Type = "Digital Output, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M768"
        CType(item, IOutput).ValueSwVariable = "M772"
        CType(item, IOutput).InvertSwVariable = "P217"
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 24
        newPin.Key = Pin.GetKey(plug1.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Output 4"
        CType(item, IOutput).Type = "Digital Output, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M769"
        CType(item, IOutput).ValueSwVariable = "M773"
        CType(item, IOutput).InvertSwVariable = "P218"
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug1.Name
        item.Key = ItemBase.GetKey(plug1.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug1.PinsCollection.Add(newPin.Number, newPin)

        ' The plug joins the collection under its name "Optional" only after all sixteen of its
        ' pins are in. The plug names used in this method are all distinct, so each Add uses a new
        ' key.
        IOs.PlugCollection.Add(plug1.Name, plug1)

        Dim plug2 As New Plug
        ' The Joystick plug holds two pins: one input on pin 25, the highest pin number in this
        ' method, and one output on pin 18.
        plug2.Name = "Joystick"
        plug2.Key = "J"
        plug2.PinsCollection = New Pins

        'Inputs
        newPin = New Pin
        newPin.Number = 25
        newPin.Key = Pin.GetKey(plug2.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Slow/fast"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M977"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug2.Name
        item.Key = ItemBase.GetKey(plug2.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug2.PinsCollection.Add(newPin.Number, newPin)

        'Outputs
        newPin = New Pin
        ' Pin 18 is also used on the Optional plug. The two do not clash because each plug has its
        ' own Pins collection and passes its own key, "J" here, to both key builders.
        newPin.Number = 18
        newPin.Key = Pin.GetKey(plug2.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Terminal out 1"
        CType(item, IOutput).Type = "PNP Output, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M964"
        CType(item, IOutput).InvertSwVariable = Nothing
        ' This output sets a hardware variable, M964, but no ValueSwVariable, unlike the four
        ' outputs on the Optional plug.
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug2.Name
        item.Key = ItemBase.GetKey(plug2.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug2.PinsCollection.Add(newPin.Number, newPin)

        ' Added under "Joystick" once both of its pins are stored.
        IOs.PlugCollection.Add(plug2.Name, plug2)

        Dim plug3 As New Plug
        plug3.Name = "EXE 1"
        ' EXE 1 to EXE 4 come from four identical blocks. They differ only in plug name, key E1 to
        ' E4, the trailing digit of the item names and the hardware variables. Each has a readhead
        ' limit on pin 10 and a fail input on pin 3.
        plug3.Key = "E1"
        plug3.PinsCollection = New Pins

        'Inputs
        newPin = New Pin
        ' The readhead limit sits on pin 10. It carries the "NPN Input, TTL Level" type text that
        ' all eight EXE inputs share.
        newPin.Number = 10
        newPin.Key = Pin.GetKey(plug3.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Readhead Limit 1"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        ' Across EXE 1 to EXE 4, the readhead limit variables run M761 to M764 and the fail
        ' variables M821 to M824, one step per plug.
        CType(item, IInput).ValueHwVariable = "M761"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug3.Name
        item.Key = ItemBase.GetKey(plug3.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug3.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        ' Pin 3 is added after pin 10. Because the collection is keyed by number, the order of
        ' these two blocks does not change the key each pin is stored under.
        newPin.Number = 3
        newPin.Key = Pin.GetKey(plug3.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 1"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        CType(item, IInput).ValueHwVariable = "M821"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug3.Name
        item.Key = ItemBase.GetKey(plug3.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug3.PinsCollection.Add(newPin.Number, newPin)

        ' Stored under "EXE 1" after its two pins.
        IOs.PlugCollection.Add(plug3.Name, plug3)

        Dim plug4 As New Plug
        plug4.Name = "EXE 2"
        ' Same layout as EXE 1, with key "E2". Both plugs use pin numbers 10 and 3, which stay
        ' apart because Pin.GetKey and ItemBase.GetKey receive different plug keys.
        plug4.Key = "E2"
        plug4.PinsCollection = New Pins

        'Inputs
        newPin = New Pin
        newPin.Number = 10
        newPin.Key = Pin.GetKey(plug4.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Readhead Limit 2"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        CType(item, IInput).ValueHwVariable = "M762"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug4.Name
        item.Key = ItemBase.GetKey(plug4.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug4.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 3
        newPin.Key = Pin.GetKey(plug4.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 2"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        CType(item, IInput).ValueHwVariable = "M822"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug4.Name
        item.Key = ItemBase.GetKey(plug4.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug4.PinsCollection.Add(newPin.Number, newPin)

        ' Stored under "EXE 2".
        IOs.PlugCollection.Add(plug4.Name, plug4)

        Dim plug5 As New Plug
        plug5.Name = "EXE 3"
        ' Third copy of the EXE layout, with key "E3" and hardware variables M763 and M823.
        plug5.Key = "E3"
        plug5.PinsCollection = New Pins

        'Inputs
        newPin = New Pin
        newPin.Number = 10
        newPin.Key = Pin.GetKey(plug5.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Readhead Limit 3"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        CType(item, IInput).ValueHwVariable = "M763"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug5.Name
        item.Key = ItemBase.GetKey(plug5.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug5.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 3
        newPin.Key = Pin.GetKey(plug5.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 3"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        CType(item, IInput).ValueHwVariable = "M823"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug5.Name
        item.Key = ItemBase.GetKey(plug5.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug5.PinsCollection.Add(newPin.Number, newPin)

        ' Stored under "EXE 3".
        IOs.PlugCollection.Add(plug5.Name, plug5)

        Dim plug6 As New Plug
        plug6.Name = "EXE 4"
        ' Last copy of the EXE layout, with key "E4" and hardware variables M764 and M824.
        plug6.Key = "E4"
        plug6.PinsCollection = New Pins

        'Inputs
        newPin = New Pin
        newPin.Number = 10
        newPin.Key = Pin.GetKey(plug6.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "Readhead Limit 4"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        CType(item, IInput).ValueHwVariable = "M764"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug6.Name
        item.Key = ItemBase.GetKey(plug6.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug6.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 3
        newPin.Key = Pin.GetKey(plug6.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "EXE Fail 4"
        CType(item, IInput).Type = "NPN Input, TTL Level"
        CType(item, IInput).ValueHwVariable = "M824"
        CType(item, IInput).InvertSwVariable = Nothing
        item.Pin = newPin.Number
        item.Plug = plug6.Name
        item.Key = ItemBase.GetKey(plug6.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug6.PinsCollection.Add(newPin.Number, newPin)

        ' Stored under "EXE 4".
        IOs.PlugCollection.Add(plug6.Name, plug6)

        'Plug "8 IN / 8 OUT"
        Dim plug7 As New Plug
        plug7.Name = "8 IN / 8 OUT"
        ' The largest plug holds sixteen pins: eight inputs, In 1 to In 8, and eight outputs, Out
        ' 1 to Out 8. The inputs use pins 1, 2, 4, 5, 7, 8, 10 and 11, in pairs with one number
        ' skipped. The outputs use 14, 15, 16, 17, 18, 20, 21 and 23.
        plug7.Key = "8IO"
        plug7.PinsCollection = New Pins

        'Inputs
        newPin = New Pin
        newPin.Number = 1
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 1"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        ' In 1 to In 8 use hardware variables M138 to M145, and Out 1 to Out 8 use M130 to M137,
        ' so the two runs of numbers meet at 137/138.
        CType(item, IInput).ValueHwVariable = "M138"
        CType(item, IInput).InvertSwVariable = Nothing
        ' Apart from SYNC, these eight are the only inputs in the method that set ValueHwLowLevel,
        ' and all of them set 0.
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 2
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 2"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M139"
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 4
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 3"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M140"
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 5
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 4"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M141"
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 7
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 5"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M142"
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 8
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 6"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M143"
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 10
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 7"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M144"
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 11
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Input(controller)
        item.Name = "In 8"
        CType(item, IInput).Type = "PNP Input, 24VDC"
        CType(item, IInput).ValueHwVariable = "M145"
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)

        ' Outputs
        newPin = New Pin
        ' Outputs on this plug set a hardware variable and an explicit Nothing for
        ' InvertSwVariable. Like the Joystick output, they assign no software variable.
        newPin.Number = 14
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 1"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M130"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 15
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 2"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M131"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 16
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 3"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M132"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 17
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 4"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M133"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 18
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 5"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M134"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 20
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 6"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M135"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 21
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 7"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M136"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 23
        newPin.Key = Pin.GetKey(plug7.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "Out 8"
        CType(item, IOutput).Type = "PNP Input, 24VDC"
        CType(item, IOutput).ValueHwVariable = "M137"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug7.Name
        item.Key = ItemBase.GetKey(plug7.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug7.PinsCollection.Add(newPin.Number, newPin)

        ' Stored under "8 IN / 8 OUT" once all sixteen pins are in.
        IOs.PlugCollection.Add(plug7.Name, plug7)

        'Plug "PICS"
        Dim plug8 As New Plug
        plug8.Name = "PICS"
        plug8.Key = ""
        plug8.PinsCollection = New Pins

        ' Outputs
        newPin = New Pin
        ' PICS holds seven outputs, on pins 1, 2, 4, 6, 7, 8 and 9, and one input, SYNC, on pin 5.
        newPin.Number = 1
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "EMERG"
        ' Type is Nothing for every PICS item, input and output alike. Every item on the other
        ' plugs gets a descriptive type text.
        CType(item, IOutput).Type = Nothing
        CType(item, IOutput).ValueHwVariable = "M988"
        ' Each PICS output pairs a hardware variable with a software variable, with low level 1.
        CType(item, IOutput).ValueSwVariable = "M996"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 2
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "PPOFF"
        CType(item, IOutput).Type = Nothing
        CType(item, IOutput).ValueHwVariable = "M984"
        CType(item, IOutput).ValueSwVariable = "M992"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 4
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "ERROR"
        CType(item, IOutput).Type = Nothing
        CType(item, IOutput).ValueHwVariable = "M987"
        CType(item, IOutput).ValueSwVariable = "M995"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 6
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "HALT"
        CType(item, IOutput).Type = Nothing
        CType(item, IOutput).ValueHwVariable = "M986"
        CType(item, IOutput).ValueSwVariable = "M994"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 7
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "PDAMP"
        CType(item, IOutput).Type = Nothing
        CType(item, IOutput).ValueHwVariable = "M985"
        CType(item, IOutput).ValueSwVariable = "M915"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 8
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "LED OFF"
        CType(item, IOutput).Type = Nothing
        CType(item, IOutput).ValueHwVariable = "M991"
        CType(item, IOutput).ValueSwVariable = "P297"
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)
        newPin = New Pin
        newPin.Number = 9
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        item = New Output(controller)
        item.Name = "READ"
        CType(item, IOutput).Type = Nothing
        CType(item, IOutput).ValueHwVariable = "M997"
        ' READ is the only PICS output whose ValueSwVariable is Nothing. Like the others, it keeps
        ' a hardware variable, M997, and low level 1.
        CType(item, IOutput).ValueSwVariable = Nothing
        CType(item, IOutput).InvertSwVariable = Nothing
        CType(item, IOutput).ValueHwLowLevel = 1
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)

        ' Inputs
        newPin = New Pin
        newPin.Number = 5
        newPin.Key = Pin.GetKey(plug8.Key, newPin.Number)
        ' SYNC is added last, although its pin number 5 falls between the outputs' numbers. Since
        ' pins are keyed by number, only the numbers matter, not the order of the blocks.
        item = New Input(controller)
        item.Name = "SYNC"
        CType(item, IInput).Type = Nothing
        CType(item, IInput).ValueHwVariable = "M311"
        ' This is the only input in the method that sets ValueSwVariable through the IInput cast,
        ' and it sets Nothing.
        CType(item, IInput).ValueSwVariable = Nothing
        CType(item, IInput).InvertSwVariable = Nothing
        CType(item, IInput).ValueHwLowLevel = 0
        item.Pin = newPin.Number
        item.Plug = plug8.Name
        item.Key = ItemBase.GetKey(plug8.Key, newPin.Number, item.Name)
        newPin.Item = item
        plug8.PinsCollection.Add(newPin.Number, newPin)

        ' PICS is the eighth and last plug added to the collection.
        IOs.PlugCollection.Add(plug8.Name, plug8)

        ' Returns the filled object, with its plugs stored under "Optional", "Joystick", "EXE 1"
        ' to "EXE 4", "8 IN / 8 OUT" and "PICS".
        Return IOs

    End Function

End Class
End Namespace
