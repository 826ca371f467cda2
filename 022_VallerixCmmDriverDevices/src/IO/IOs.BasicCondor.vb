#Region "Imports"

Imports Vallerix.Services
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Driver.Devices.Plc
Imports Vallerix.Diagnostics

#End Region

Namespace IO

Partial Public Class IOs
    Implements IIOs


    ''' <summary>
    ''' Builds the controller's IO map. There is one Plug per connector, each Plug holds Pins keyed
    ''' by pin number, and each Pin holds one Input or Output bound to the given controller. Signals
    ''' gated on swver appear only when swver is above 31.35. When swapp is Laserwork, the EXE 5
    ''' plug is added and many signals get a second display name. Each call creates new IOs, Plug,
    ''' Pin and item objects; only the controller is shared between them.
    ''' </summary>
    Public Shared Function CreateIOsBasicCondor(ByVal swver As Double, ByVal swapp As AppTypes, ByVal controller As Vallerix.BrileLin.Driver.Controller) As IOs

        ' ioList is the object the function returns, and every plug built below ends up in its
        ' PlugCollection. A new IOs is created on each call, so two maps built for different swver
        ' or swapp values never share plugs, pins or items, and changing the contents of one
        ' returned map leaves any other map as it was.
        Dim ioList As New IOs
        ' PlugCollection must exist before the first plug is added to it.
        ioList.PlugCollection = New Plugs

        ' These three variables are reused cursors. Every block must assign New to curPin and iitm
        ' before setting fields. Otherwise it would change an object already stored in an earlier
        ' pin.
        Dim iitm As IItem
        Dim curPin As Pin
        Dim curPlug As Plug

        '* --------
        '* Plug X51
        '* --------
        curPlug = New Plug
        ' Name is also the key used when the plug goes into PlugCollection, and it is copied into
        ' each item's Plug field. Plug names must therefore differ across the whole map, and
        ' renaming one changes how it is looked up.
        curPlug.Name = "Optional X51"
        ' Key is combined with pin numbers and item names to build the Pin and item keys of this
        ' plug.
        curPlug.Key = "X51"
        ' Every plug gets its own new Pins collection right after its Name and Key are set. All
        ' the pin blocks that follow add to curPlug.PinsCollection, so this assignment has to come
        ' before the first pin of the plug is stored.
        curPlug.PinsCollection = New Pins

        ' Every pin follows the same order. Number is set first, because Pin.GetKey and
        ' ItemBase.GetKey read it at the moment of the call. Setting it later would leave both
        ' keys built from the old number.
        curPin = New Pin
        ' The four fault inputs take pins 1 to 4 in order, so on X51 the pin number equals the
        ' input number. That does not hold on most other plugs, where each block states its own
        ' pin.
        curPin.Number = 1
        ' Pin.GetKey receives the plug's Key ("X51") and the number just set, so the pin key
        ' depends on both fields. Changing either field after this call would not update the key
        ' already stored in curPin.Key.
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        ' The item is built through the Input constructor with the controller argument. It is held
        ' through the IItem cursor, which lets the same variable take both Input and Output
        ' objects in the blocks below.
        iitm = New Input(controller)
        ' Name is the text that goes into the item key, and it stays the same in every app. Where
        ' an app needs a different display text, the blocks below put it in NameAlias and leave
        ' Name alone.
        iitm.Name = "Fault Input 1"
        ' Type is a free-text label chosen per block, for example "PNP Input, 24VDC" on Machine
        ' Interface and "NPN Input, TTL Level" on the EXE plugs. This function never reads it back
        ' or branches on it.
        iitm.Type = "Input, 24VDC"
        ' The fault inputs follow the pattern M3n23 for the value and P3n20 for inversion, where n
        ' is the input number. For example, Fault Input 3 uses M3323 and P3320.
        iitm.ValueHwVariable = "M3123"
        iitm.InvertSwVariable = "P3120"
        ' The item keeps its own copy of the pin number and the plug name, so code that holds only
        ' the item can still tell where it is wired. Both values come from the cursors, so they
        ' must be copied after curPin.Number and curPlug.Name have their final values.
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        ' The item key is built from Name, not NameAlias, so an alias never changes an item's key.
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        ' Assigning the item to the pin's Item is what makes it reachable through the map. The pin
        ' is then stored in the plug, and the plug is stored in ioList, so an item is only found
        ' in the returned map by way of its pin.
        curPin.Item = iitm
        ' Pins are stored under their pin number, so a number may appear only once within a plug.
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 2
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Fault Input 2"
        iitm.Type = "Input, 24VDC"
        iitm.ValueHwVariable = "M3223"
        iitm.InvertSwVariable = "P3220"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 3
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Fault Input 3"
        iitm.Type = "Input, 24VDC"
        iitm.ValueHwVariable = "M3323"
        iitm.InvertSwVariable = "P3320"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 4
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Fault Input 4"
        iitm.Type = "Input, 24VDC"
        ' With n = 4 the fault pattern gives M3423 for the value and P3420 for inversion, the
        ' values used here for the last X51 input.
        iitm.ValueHwVariable = "M3423"
        iitm.InvertSwVariable = "P3420"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        ' After this Add, X51 holds four pins numbered 1 to 4, each with one Input. None of its
        ' contents depend on swver or swapp, so every map built by this function has the same X51
        ' plug.
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' The plug is added only after all its pins are in place, and it is stored under its Name.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)


        '* ----------------------------
        '* Plug "Machine Interface"
        '* ----------------------------
        curPlug = New Plug
        ' The collection key is this full Name, including its space. A lookup of this plug must
        ' use "Machine Interface" and not the short Key "M".
        curPlug.Name = "Machine Interface"
        ' Key "M" is the prefix for every pin key and item key on this plug. For Ref. Flag 1 the
        ' pin key comes from Pin.GetKey("M", 4) and the item key from ItemBase.GetKey("M", 4,
        ' "Ref. Flag 1").
        curPlug.Key = "M"
        curPlug.PinsCollection = New Pins

        ' Pins on this plug are added in signal groups (flags, Limit+, Limit-, then the outputs
        ' and contacts), not in pin-number order.
        curPin = New Pin
        curPin.Number = 4
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Ref. Flag 1"
        iitm.Type = "PNP Input, 24VDC"
        ' Reference flags use P124n for the value and P124(n+4) for inversion. For example, flag 2
        ' uses P1242 and P1246.
        iitm.ValueHwVariable = "P1241"
        ' With n = 1 the reference flag pattern gives P1241 for the value and 1241 + 4 = P1245 for
        ' inversion.
        iitm.InvertSwVariable = "P1245"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 5
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Ref. Flag 2"
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "P1242"
        iitm.InvertSwVariable = "P1246"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        ' The three reference flags sit on pins 4, 5 and 17. A flag's pin therefore can't be
        ' worked out from its index, and each block has to give its pin number directly.
        curPin.Number = 17
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Ref. Flag 3"
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "P1243"
        iitm.InvertSwVariable = "P1247"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        ' Limit+ uses pins 12, 13 and 25, and Limit- uses pins 10, 11 and 23. Each Limit- pin is
        ' two below the Limit+ pin with the same index; for index 3 these are pins 25 and 23.
        curPin.Number = 12
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        ' Limit+ inputs use P122n and P122(n+4), and Limit- inputs use P123n and P123(n+4). For
        ' example, Limit- 3 uses P1233 and P1237.
        iitm.Name = "Limit+ 1"
        iitm.Type = "PNP Input, 24VDC"
        ' With n = 1 the Limit+ pattern gives P1221 for the value and 1221 + 4 = P1225 for
        ' inversion.
        iitm.ValueHwVariable = "P1221"
        iitm.InvertSwVariable = "P1225"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        ' Limit+ 1 is stored under pin number 12. Emerg in 2 also uses 12, but on the Joystick
        ' plug, so the two entries sit in different Pins collections and never compete for the
        ' same key.
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 13
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Limit+ 2"
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "P1222"
        iitm.InvertSwVariable = "P1226"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 25
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Limit+ 3"
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "P1223"
        iitm.InvertSwVariable = "P1227"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 10
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Limit- 1"
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "P1231"
        iitm.InvertSwVariable = "P1235"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 11
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Limit- 2"
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "P1232"
        iitm.InvertSwVariable = "P1236"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 23
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Limit- 3"
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "P1233"
        iitm.InvertSwVariable = "P1237"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 6
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        ' An Output is created here instead of an Input. It goes into the same IItem cursor and is
        ' stored on its pin in the same way, so one plug can hold a mix of Inputs and Outputs.
        iitm = New Output(controller)
        iitm.Name = "Air valve"
        ' In Laserwork the valve gets a second name and has its inversion variable cleared. In
        ' other apps the Output keeps whatever its constructor set.
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Air valve Main"
            iitm.InvertSwVariable = Nothing
        End If
        ' Type and the fields below are set after the Laserwork branch. That branch only writes
        ' NameAlias and InvertSwVariable, so doing it first or last gives the same result.
        iitm.Type = "PNP Output, 24VDC/0.5A"
        iitm.ValueHwVariable = "M967"
        ' On this plug, the outputs and the voltage-free contacts set ValueHwLowLevel to 1. The
        ' PNP inputs above do not set it.
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 22
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        ' The two brakes pair M962 with P392 and M963 with P393. Brake 2 is placed on pin 20,
        ' after the air sensor.
        iitm.Name = "Brake 1"
        iitm.Type = "PNP Output, 24VDC/0.5A"
        iitm.ValueHwVariable = "M962"
        iitm.InvertSwVariable = "P392"
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 16
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Air sensor"
        ' Unlike the air valve, the air sensor clears its inversion variable in every app. Only
        ' the alias depends on Laserwork.
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Emerg Air sensor Main"
        End If
        iitm.Type = "Voltage-free contact"
        iitm.ValueHwVariable = "M976"
        ' Air sensor sets InvertSwVariable to Nothing after the Laserwork branch. Because of that,
        ' the branch only needs to set the alias.
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 20
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Brake 2"
        iitm.Type = "PNP Output, 24VDC/0.5A"
        iitm.ValueHwVariable = "M963"
        iitm.InvertSwVariable = "P393"
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 14
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        ' Emerg Ext 1 on pin 14 reads M1040 and clears its inversion variable with no swapp check.
        ' It therefore ends up the same in every app.
        iitm.Name = "Emerg Ext 1"
        iitm.Type = "Voltage-free contact"
        iitm.ValueHwVariable = "M1040"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)


        ' Machine Interface is stored with 14 pins, numbered 4, 5, 17, 12, 13, 25, 10, 11, 23, 6,
        ' 22, 16, 20 and 14. These numbers all differ, as the per-number Pins key requires. Its
        ' pin set does not depend on swver, and swapp only changes the aliases and the Air valve
        ' inversion.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        '* ----------------------------
        '* Plug "Joystick"
        '* ----------------------------
        curPlug = New Plug
        ' The Joystick pin set depends on swver. With swver above 31.35 it holds pin 12 in
        ' addition to pins 25, 18 and 24 and the Emerg power pin. With a lower swver it has no pin
        ' 12.
        curPlug.Name = "Joystick"
        curPlug.Key = "J"
        curPlug.PinsCollection = New Pins

        ' Pin 25 is also used on Machine Interface. This is allowed because each plug has its own
        ' Pins collection.
        curPin = New Pin
        curPin.Number = 25
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Slow/fast"
        iitm.Type = "PNP Input, 24VDC"
        ' Slow/fast is a PNP input and, unlike the contacts on this plug, does not set
        ' ValueHwLowLevel. It keeps whatever value the Input constructor gives it.
        iitm.ValueHwVariable = "M977"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 18
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        ' Terminal out 1 is the only Output stored on a Joystick pin. Like the contacts on this
        ' plug, it sets ValueHwLowLevel to 1.
        iitm = New Output(controller)
        iitm.Name = "Terminal out 1"
        iitm.Type = "PNP Output, 24VDC"
        iitm.ValueHwVariable = "M964"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 24
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Emerg in 1"
        iitm.Type = "Voltage-free contact"
        ' Unlike the other Joystick items, Emerg in 1 does not assign InvertSwVariable, so its
        ' inversion variable is whatever the Input constructor set.
        iitm.ValueHwVariable = "M978"
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' The comparison is strict, so 31.35 itself is excluded and 31.36 is included.
        If swver > 31.35 Then
            curPin = New Pin
            ' In the newer-swver case, pin 12 carries Emerg in 2 on M813. For swver 31.35 or lower
            ' the Joystick plug has no entry under 12 at all, so code that looks up this pin by
            ' number has to handle it being absent.
            curPin.Number = 12
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            iitm = New Input(controller)
            iitm.Name = "Emerg in 2"
            iitm.Type = "Voltage-free contact"
            iitm.ValueHwVariable = "M813"
            iitm.InvertSwVariable = Nothing
            iitm.ValueHwLowLevel = 1
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
            curPin.Item = iitm
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            iitm = New Output(controller)
            iitm.Name = "Enable Emerg in 2"
            iitm.Type = "Internal"
            iitm.ValueHwVariable = "P1344"
            iitm.InvertSwVariable = Nothing
            iitm.ValueHwLowLevel = 1
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        End If

        curPin = New Pin
        ' This block does not assign curPin.Number. Pin.GetKey, ItemBase.GetKey and the
        ' PinsCollection key all use the number the Pin holds right after New Pin, while the
        ' item's own Pin field is set to 0 directly below.
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Emerg power"
        iitm.Type = "Voltage-free contact"
        iitm.ValueHwVariable = "M1041"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = 0
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' The Joystick plug is stored after its optional pin, so the swver check only changes what
        ' the plug holds. The plug's place in the build order stays the same.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        '* ------------
        '* Plug EXE 1
        '* ------------
        curPlug = New Plug
        ' EXE 1 to 3 share one layout. Readhead Limit uses P125n and P125(n+4), Readhead LimitP
        ' uses P126n and P126(n+4), EXE Fail uses M82n, and Input A, Input B and Ref. Mark use
        ' M3n17, M3n18 and M3n19. For example, EXE 2 gets P1252/P1256, P1262/P1266, M822 and M3217
        ' to M3219.
        curPlug.Name = "EXE 1"
        ' Each EXE plug needs its own Key and Name, because all three reuse pins 3, 4, 5, 6, 10
        ' and 11 and item names differ only by their trailing number.
        curPlug.Key = "E1"
        curPlug.PinsCollection = New Pins

        curPin = New Pin
        ' Pins on each EXE plug are added in the order 10, 11, 3, 6, 5, 4. As a result, Input A
        ' ends up on a higher pin than Input B, and Ref. Mark takes the lowest of the three RS422
        ' pins.
        curPin.Number = 10
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Readhead Limit 1"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "P1251"
        ' For EXE 1 the readhead limit inversion is the value variable plus 4: 1251 + 4 = 1255.
        iitm.InvertSwVariable = "P1255"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 11
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Readhead LimitP 1"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "P1261"
        iitm.InvertSwVariable = "P1265"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 3
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "EXE Fail 1"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "M821"
        ' EXE Fail and the three RS422 signals all clear InvertSwVariable. On each EXE plug, only
        ' the two readhead limits carry an inversion variable.
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 6
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Input A 1"
        iitm.Type = "RS422, TTL"
        ' For EXE 1 the M3n17 pattern with n = 1 gives M3117, M3118 and M3119 for Input A, Input B
        ' and Ref. Mark.
        iitm.ValueHwVariable = "M3117"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 5
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Input B 1"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3118"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 4
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Ref. Mark 1"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3119"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' EXE 1 is stored with pins 3, 4, 5, 6, 10 and 11. EXE 2 and EXE 3 below use the same pin
        ' numbers under their own Name and Key.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        '* ------------
        '* Plug EXE 2
        '* ------------
        curPlug = New Plug
        ' EXE 2 differs from EXE 1 only in the trailing 2 of its Name and Key and in its n = 2
        ' variables. A change to the EXE layout therefore has to be made in each EXE block by
        ' hand, because nothing here builds them from a shared routine.
        curPlug.Name = "EXE 2"
        curPlug.Key = "E2"
        curPlug.PinsCollection = New Pins

        curPin = New Pin
        curPin.Number = 10
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Readhead Limit 2"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "P1252"
        iitm.InvertSwVariable = "P1256"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 11
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Readhead LimitP 2"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "P1262"
        iitm.InvertSwVariable = "P1266"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 3
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "EXE Fail 2"
        iitm.Type = "NPN Input, TTL Level"
        ' M822 is the M82n fail signal with n = 2, one above EXE 1's M821.
        iitm.ValueHwVariable = "M822"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 6
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Input A 2"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3217"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 5
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Input B 2"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3218"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 4
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Ref. Mark 2"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3219"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        '* ------------
        '* Plug EXE 3
        '* ------------
        curPlug = New Plug
        ' For EXE 3 the layout gives P1253 and P1257, P1263 and P1267, M823, and M3317 to M3319.
        ' These are exactly the values used in the blocks below.
        curPlug.Name = "EXE 3"
        curPlug.Key = "E3"
        curPlug.PinsCollection = New Pins

        curPin = New Pin
        curPin.Number = 10
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Readhead Limit 3"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "P1253"
        iitm.InvertSwVariable = "P1257"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 11
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Readhead LimitP 3"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "P1263"
        iitm.InvertSwVariable = "P1267"
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 3
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "EXE Fail 3"
        iitm.Type = "NPN Input, TTL Level"
        iitm.ValueHwVariable = "M823"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 6
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Input A 3"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3317"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 5
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Input B 3"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3318"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 4
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "Ref. Mark 3"
        iitm.Type = "RS422, TTL"
        iitm.ValueHwVariable = "M3319"
        iitm.InvertSwVariable = Nothing
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        '* ------------
        '* Plug EXE 5
        '* ------------
        If swapp = AppTypes.Laserwork Then
            ' EXE 5 is built only for Laserwork, so in every other app the map has no plug named
            ' "EXE 5". Its pin numbers, names and item kinds follow EXE 1 to 3, but its variables
            ' do not follow their formulas, as the blocks below show.
            curPlug = New Plug
            curPlug.Name = "EXE 5"
            curPlug.Key = "E5"
            curPlug.PinsCollection = New Pins

            curPin = New Pin
            curPin.Number = 10
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            iitm = New Input(controller)
            iitm.Name = "Readhead Limit 5"
            iitm.Type = "NPN Input, TTL Level"
            ' The readhead limits here pair P2015 with P2016 and P2017 with P2018. The inversion
            ' variable is the next number after the value, not the value plus 4 as on EXE 1 to 3.
            iitm.ValueHwVariable = "P2015"
            iitm.InvertSwVariable = "P2016"
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
            curPin.Item = iitm
            curPlug.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin
            curPin.Number = 11
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            iitm = New Input(controller)
            iitm.Name = "Readhead LimitP 5"
            iitm.Type = "NPN Input, TTL Level"
            iitm.ValueHwVariable = "P2017"
            iitm.InvertSwVariable = "P2018"
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
            curPin.Item = iitm
            curPlug.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin
            curPin.Number = 3
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            iitm = New Input(controller)
            iitm.Name = "EXE Fail 5"
            iitm.Type = "NPN Input, TTL Level"
            ' EXE Fail 5 reads M826, one above what M82n would give for n = 5. The RS422 signals
            ' below use M3617 to M3619, which is the M3n17 pattern with n = 6.
            iitm.ValueHwVariable = "M826"
            iitm.InvertSwVariable = Nothing
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
            curPin.Item = iitm
            curPlug.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin
            curPin.Number = 6
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            iitm = New Input(controller)
            iitm.Name = "Input A 5"
            iitm.Type = "RS422, TTL"
            iitm.ValueHwVariable = "M3617"
            iitm.InvertSwVariable = Nothing
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
            curPin.Item = iitm
            curPlug.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin
            curPin.Number = 5
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            iitm = New Input(controller)
            iitm.Name = "Input B 5"
            iitm.Type = "RS422, TTL"
            iitm.ValueHwVariable = "M3618"
            iitm.InvertSwVariable = Nothing
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
            curPin.Item = iitm
            curPlug.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            iitm = New Input(controller)
            iitm.Name = "Ref. Mark 5"
            iitm.Type = "RS422, TTL"
            iitm.ValueHwVariable = "M3619"
            iitm.InvertSwVariable = Nothing
            iitm.Pin = curPin.Number
            iitm.Plug = curPlug.Name
            iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
            curPin.Item = iitm
            curPlug.PinsCollection.Add(curPin.Number, curPin)

            ' When EXE 5 is present, it is added between EXE 3 and 8 IN / 8 OUT in build order.
            ioList.PlugCollection.Add(curPlug.Name, curPlug)
        End If
        '* -----------------------------
        '* Plug "8 IN / 8 OUT"
        '* -----------------------------
        curPlug = New Plug
        ' Inputs In 1 to 8 use M138 to M145 on pins 1, 2, 4, 5, 7, 8, 10 and 11. Outputs Out 1 to
        ' 8 use M130 to M137 on pins 14 to 18, 20, 21 and 23. Every item on this plug sets
        ' ValueHwLowLevel to 0.
        curPlug.Name = "8 IN / 8 OUT"
        curPlug.Key = "8IO"
        curPlug.PinsCollection = New Pins

        curPin = New Pin
        ' Input n uses M(137 + n) and Output n uses M(129 + n). For example, In 5 on pin 7 gives
        ' M142, and Out 3 on pin 16 gives M132.
        curPin.Number = 1
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 1"
        ' In Laserwork, In 1 to 8 and Out 1 to 4 get an alias, and all sixteen items clear their
        ' inversion variable. Name stays "In n" or "Out n" in every app, so keys stay the same.
        If swapp = AppTypes.Laserwork Then
            ' In Laserwork only NameAlias and InvertSwVariable change. The value variable, type
            ' and pin stay the same, so In 1 is read from M138 in every app.
            iitm.NameAlias = "Door(1) closed"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M138"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 2
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 2"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Door(1) open"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M139"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 4
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 3"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Door(2) closed"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M140"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 5
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 4"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Door(2) open"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M141"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 7
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 5"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Key switch"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M142"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 8
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 6"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Air sensor Clamp"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M143"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 10
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 7"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Doors error"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M144"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 11
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "In 8"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Radiation"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M145"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 14
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        ' The outputs start at pin 14, above 11, the highest input pin. Inputs and outputs on this
        ' plug therefore never compete for a pin number in PinsCollection.
        iitm = New Output(controller)
        iitm.Name = "Out 1"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Door(1) cmd"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M130"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 15
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Out 2"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Door(2) cmd"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M131"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 16
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Out 3"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "FW running"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M132"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 17
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Out 4"
        If swapp = AppTypes.Laserwork Then
            iitm.NameAlias = "Cabin light"
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M133"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 18
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Out 5"
        ' Out 5 to Out 8 get no alias in Laserwork. Only the inversion variable is cleared.
        If swapp = AppTypes.Laserwork Then
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M134"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 20
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Out 6"
        If swapp = AppTypes.Laserwork Then
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M135"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 21
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Out 7"
        If swapp = AppTypes.Laserwork Then
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M136"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 23
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Out 8"
        If swapp = AppTypes.Laserwork Then
            iitm.InvertSwVariable = Nothing
        End If
        iitm.Type = "PNP Input, 24VDC"
        iitm.ValueHwVariable = "M137"
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' The 8 IN / 8 OUT plug is stored with sixteen pins in every app. swapp only changes
        ' NameAlias on twelve items, In 1 to 8 and Out 1 to 4, and InvertSwVariable on all
        ' sixteen.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        '* -------------
        '* Plug "PICS"
        '* -------------
        curPlug = New Plug
        ' PICS items carry a hardware variable and a separate software variable (ValueSwVariable).
        ' None of them set a Type. The outputs use ValueHwLowLevel 1, and SYNC, the only input,
        ' uses 0.
        curPlug.Name = "PICS"
        curPlug.Key = ""
        curPlug.PinsCollection = New Pins

        curPin = New Pin
        curPin.Number = 1
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        ' EMERG on pin 1 is the first PICS output. The plug's pins are 1, 2, 4, 5, 6, 7, 8 and 9,
        ' with SYNC on pin 5 added last, so the order of Add calls does not follow the pin order.
        iitm = New Output(controller)
        iitm.Name = "EMERG"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M988"
        ' On this plug the hardware variables are M984 to M991 and M997. Most software variables
        ' are M992 to M996, but PDAMP uses M915 and LED OFF uses P297.
        iitm.ValueSwVariable = "M996"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 2
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "PPOFF"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M984"
        ' For PPOFF, ERROR, HALT and EMERG, the software variable is the hardware variable plus 8.
        ' For PPOFF, M984 gives M992, and for ERROR, M987 gives M995.
        iitm.ValueSwVariable = "M992"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 4
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "ERROR"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M987"
        iitm.ValueSwVariable = "M995"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 6
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "HALT"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M986"
        iitm.ValueSwVariable = "M994"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 7
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "PDAMP"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M985"
        iitm.ValueSwVariable = "M915"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 8
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "LED OFF"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M991"
        iitm.ValueSwVariable = "P297"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 9
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        ' READ is the only PICS output without a software variable.
        iitm.Name = "READ"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M997"
        iitm.ValueSwVariable = Nothing
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 5
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        ' SYNC reads M311, which lies outside the M984 to M997 range of the PICS outputs. It also
        ' clears both its software and its inversion variable.
        iitm.Name = "SYNC"
        iitm.Type = Nothing
        iitm.ValueHwVariable = "M311"
        iitm.ValueSwVariable = Nothing
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' PICS is stored with eight pins, and its contents depend on neither swver nor swapp.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        iitm = New Input(controller)
        iitm.Name = "BASE Relais"
        iitm.Type = "Internal signal"
        iitm.ValueHwVariable = "M1042"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 1
        iitm.Pin = 0
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)



        '* -------------------------------
        '* Plug "AVBoard Motor X8"
        '* -------------------------------
        curPlug = New Plug
        ' On the AVBoard plugs, the first channel uses M134x variables and the second uses M144x.
        ' For example, Brake 11 uses M1345 and Brake 12 uses M1445.
        curPlug.Name = "AVBoard Motor X8"
        curPlug.Key = ""
        curPlug.PinsCollection = New Pins

        curPin = New Pin
        ' Brake 11 and Brake 12 are Outputs on pins 16 and 17 with ValueHwLowLevel 0. Brake 1 and
        ' Brake 2 on Machine Interface use 1 instead.
        curPin.Number = 16
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Brake 11"
        ' This plug sets Type to "Output, 24V" and clears both the software and the inversion
        ' variable on each brake.
        iitm.Type = "Output, 24V"
        iitm.ValueHwVariable = "M1345"
        iitm.ValueSwVariable = Nothing
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 17
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Output(controller)
        iitm.Name = "Brake 12"
        iitm.Type = "Output, 24V"
        iitm.ValueHwVariable = "M1445"
        iitm.ValueSwVariable = Nothing
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' AVBoard Motor X8 holds only these two brake pins and is added for every swver and swapp.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        '* -------------------------------
        '* Plug "AVBoard Encoder X9"
        '* -------------------------------
        curPlug = New Plug
        ' IO IN 1 to 3 use M1346 to M1348, and IO IN 4 to 6 use M1446 to M1448, on pins 11 to 16
        ' in order.
        curPlug.Name = "AVBoard Encoder X9"
        curPlug.Key = ""
        curPlug.PinsCollection = New Pins

        curPin = New Pin
        ' The pin number is 10 plus the input index, so IO IN 5 sits on pin 15. The variable is
        ' M1345 + n for n up to 3 and M1442 + n from n = 4, so IO IN 1 gives M1346 and IO IN 5
        ' gives M1447.
        curPin.Number = 11
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "IO IN 1"
        ' All six inputs here use Type "Input, 5V" and ValueHwLowLevel 0, and each clears
        ' InvertSwVariable. None of them depends on swver or swapp.
        iitm.Type = "Input, 5V"
        iitm.ValueHwVariable = "M1346"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 12
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "IO IN 2"
        iitm.Type = "Input, 5V"
        iitm.ValueHwVariable = "M1347"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 13
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "IO IN 3"
        iitm.Type = "Input, 5V"
        iitm.ValueHwVariable = "M1348"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 14
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "IO IN 4"
        iitm.Type = "Input, 5V"
        iitm.ValueHwVariable = "M1446"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 15
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "IO IN 5"
        iitm.Type = "Input, 5V"
        iitm.ValueHwVariable = "M1447"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        curPin = New Pin
        curPin.Number = 16
        curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
        iitm = New Input(controller)
        iitm.Name = "IO IN 6"
        iitm.Type = "Input, 5V"
        iitm.ValueHwVariable = "M1448"
        iitm.InvertSwVariable = Nothing
        iitm.ValueHwLowLevel = 0
        iitm.Pin = curPin.Number
        iitm.Plug = curPlug.Name
        iitm.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, iitm.Name)
        curPin.Item = iitm
        curPlug.PinsCollection.Add(curPin.Number, curPin)

        ' AVBoard Encoder X9 is added last, so in every app it comes after AVBoard Motor X8 in the
        ' build order of PlugCollection.
        ioList.PlugCollection.Add(curPlug.Name, curPlug)

        ' The map is returned fully built. Which plugs and pins it holds depends only on swver and
        ' swapp.
        Return ioList
    End Function


End Class
End Namespace
