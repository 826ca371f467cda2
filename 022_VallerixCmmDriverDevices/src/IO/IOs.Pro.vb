Imports Vallerix.Cmm.Driver.Interface.IO
Imports Vallerix.Cmm.Driver.Devices.IO
Imports Vallerix.Diagnostics
Imports Vallerix.BrileLin.Driver
Imports Vallerix.BrileLin.Driver.Devices

Namespace IO
    Partial Public Class IOs
        Implements IIOs

#Region " CREATE -----------------------------------------"

        ''' <summary>
        ''' Builds the complete input/output table: one Plug per connector, each holding Pins
        ''' keyed by pin number, each Pin holding one Input or Output bound to controller. swver
        ''' decides whether pin 12 exists on the Joystick plug. swapp = Main adds the EXE 5
        ''' connector, sets name aliases and clears several invert variables. Every call creates
        ''' new Plug, Pin and item objects and returns them in a new IOs.
        ''' </summary>
        Public Shared Function CreateIOsPro(ByVal swver As Double, _
                                         ByVal swapp As Vallerix.Services.AppTypes, _
                                           ByVal controller As Controller) As IOs

            ' i is the table being filled. Nothing below reads from it. Each finished plug is only
            ' added to its PlugCollection, and this same object is returned at the end, so a plug
            ' that is built but never added to PlugCollection does not appear in the result.
            Dim i As IOs = New IOs
            ' The returned IOs gets its own Plugs collection, so nothing built by an earlier
            ' call is shared with this one.
            i.PlugCollection = New Plugs

            ' item is typed as IItem so that one variable can hold either an Input or an Output.
            ' Every property below is set through that interface, which is why ValueSwVariable and
            ' ValueHwLowLevel are written the same way on both kinds of item, and why SYNC, an
            ' Input, can still have ValueSwVariable assigned.
            Dim item As IItem
            ' curPin and item are reused for every entry. Each entry starts with New Pin() and
            ' a New Input or Output, so every stored pin gets its own Pin and item object.
            Dim curPin As Pin

            ' menu tab
            ' The plug is filled through IPlug. menutab is pointed at a new Plug at the start
            ' of each connector block, so pins added afterwards never land in the previous
            ' connector.
            Dim menutab As IPlug = New Plug
            ' This display name is used three ways: as the plug's Name, as its key when the block
            ' ends with PlugCollection.Add, and as the item.Plug text that each item on this
            ' connector copies.
            menutab.Name = "Optional X51"
            ' X51 is the short key that Pin.GetKey and ItemBase.GetKey combine with pin numbers
            ' and item names. Pin 1 gets its key from X51 and 1, and its item gets one from X51, 1
            ' and Fault Input 1.
            menutab.Key = "X51"
            ' Each plug needs its own new Pins collection before the first pin is added; it
            ' must not be shared between plugs.
            menutab.PinsCollection = New Pins

            ' X51 pattern per channel n: Fault Input n sits on pin n, reads M3n23 and is
            ' inverted through P3n20. For channel 3 that gives pin 3, M3323 and P3320. These
            ' addresses share the M3n-- block with the encoder signals of connector EXE n.
            curPin = New Pin()
            ' X51 is the only plug here whose pin numbers equal the channel numbers, running 1 to
            ' 4 with no gaps. The other connectors spread their pins, so there a pin number cannot
            ' be read as a channel number.
            curPin.Number = 1
            ' Pin keys and item keys are built from the plug Key, so the plug Key has to be
            ' assigned before the first Pin.GetKey call of a block. Moving the Key assignment
            ' down would build these keys from whatever Key held at that point.
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            ' Every item is constructed with the controller passed into this method. All Inputs
            ' and Outputs in the returned table therefore hold the same controller object, and no
            ' item is built without one.
            item = New Input(controller)
            item.Name = "Fault Input 1"
            ' Type is a descriptive string only. Nothing in this method branches on it, and the
            ' same text repeats across many items, so changing it alters no key and no address.
            item.Type = "Input, 24VDC"
            ' ValueHwVariable names the controller variable read for this item. For channel 1 the
            ' M3n23 pattern gives M3123.
            item.ValueHwVariable = "M3123"
            ' Inputs on X51 get an invert variable but set neither ValueSwVariable nor
            ' ValueHwLowLevel, so both keep whatever Input gives them by default.
            item.InvertSwVariable = "P3120"
            ' The pin number is stored twice, on the Pin and on the item. Keys are built from
            ' curPin.Number, while item.Pin is what the item itself reports, so renumbering a
            ' contact means changing both, or the item's key and its reported pin disagree.
            item.Pin = curPin.Number
            ' Item.Plug holds the plug's display Name, while both keys use its short Key.
            ' Renaming a plug changes what its items report as their plug but leaves their
            ' keys unchanged.
            item.Plug = menutab.Name
            ' GetKey combines plug Key, pin number and item Name. This line has to stay after
            ' Name and curPin.Number are set, or the key is built from the previous or unset
            ' values.
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            ' The link runs one way. The Pin holds the item, while the item knows its pin only by
            ' number and its plug only by name, so a Pin can be reached from the item only through
            ' the plug's Pins collection.
            curPin.Item = item
            ' Within one plug, pins are keyed by pin number, so treat each number as unique
            ' per plug. The same number on different plugs does not clash, because every plug
            ' gets its own Pins collection.
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Channel 2 uses pin 2, value M3223 and invert P3220. Only the digit after M3 and P3
            ' changes from channel 1.
            curPin.Number = 2
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Fault Input 2"
            item.Type = "Input, 24VDC"
            item.ValueHwVariable = "M3223"
            item.InvertSwVariable = "P3220"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Channel 3 follows the X51 pattern: pin 3, M3323 and P3320.
            curPin.Number = 3
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Fault Input 3"
            item.Type = "Input, 24VDC"
            item.ValueHwVariable = "M3323"
            item.InvertSwVariable = "P3320"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Channel 4 closes the X51 plug with pin 4, M3423 and P3420. The same M34 block holds
            ' the encoder signals M3417 to M3419 of EXE 4 further down.
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Fault Input 4"
            item.Type = "Input, 24VDC"
            item.ValueHwVariable = "M3423"
            item.InvertSwVariable = "P3420"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' PlugCollection is keyed by the plug's display Name, so every plug Name in this
            ' method has to differ. "Optional X51" and "Optional" are separate keys.
            i.PlugCollection.Add(menutab.Name, menutab)

            ' menu tab
            menutab = New Plug
            menutab.Name = "Optional"
            ' O is the short key of the Optional plug. With it, the pin key of Ref. Flag 1 is
            ' built from O and 2, and its item key from O, 2 and Ref. Flag 1.
            menutab.Key = "O"
            menutab.PinsCollection = New Pins

            ' ABSOLUTE DIG INPUT:
            curPin = New Pin()
            ' The Optional plug steps its pins by 3 per channel. Reference flags use pins 2,
            ' 5, 8 and 11, Limit+ uses 1, 4, 7 and 10, Limit- uses 14, 17, 20 and 23, and the
            ' outputs use 15, 18, 21 and 24. Ref. Flag n reads P124n and is inverted through
            ' the address four higher. Flag 3 gives P1243 and P1247.
            curPin.Number = 2
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Flag 1"
            ' Every input on this plug is typed PNP Input, 24VDC, while the four outputs at the
            ' end are typed NPN Output. The strings are only stored here and are not checked.
            item.Type = "PNP Input, 24VDC"
            ' Flag 1 reads P1241 and is inverted through P1245, four higher.
            item.ValueHwVariable = "P1241"
            item.InvertSwVariable = "P1245"
            ' Inputs on the Optional plug set no ValueHwLowLevel. On this plug only the outputs
            ' further down give it the value 1.
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            ' Pins are added grouped by signal, not in pin order. The Number set on each pin
            ' identifies the contact, not its place in this list.
            curPin.Number = 5
            ' With a step of 3 per channel, reference flag n lies on pin 3n - 1, so flag 2 lands
            ' on pin 5 and reads P1242 inverted through P1246.
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Flag 2"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1242"
            item.InvertSwVariable = "P1246"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            ' Flag 3 sits on pin 8, since 3 × 3 - 1 = 8. Its addresses are P1243 and P1247.
            curPin.Number = 8
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Flag 3"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1243"
            item.InvertSwVariable = "P1247"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Flag 4 sits on pin 11, since 3 × 4 - 1 = 11. It reads P1244 with invert P1248, and
            ' with it the four flags use all of P1241 to P1248.
            curPin.Number = 11
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Flag 4"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1244"
            item.InvertSwVariable = "P1248"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            ' Limit+ n reads P122n and Limit- n reads P123n, each inverted through the address
            ' four higher. Limit+ 3 gives P1223 and P1227, and Limit- 2 gives P1232 and P1236.
            curPin.Number = 1
            ' Limit+ n lies on pin 3n - 2, one below the reference flag of the same channel.
            ' Limit+ 1 is on pin 1, next to Ref. Flag 1 on pin 2.
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit+ 1"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1221"
            item.InvertSwVariable = "P1225"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Limit+ 2 sits on pin 3 × 2 - 2 = 4, reads P1222 and is inverted through P1226.
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit+ 2"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1222"
            item.InvertSwVariable = "P1226"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 7
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit+ 3"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1223"
            item.InvertSwVariable = "P1227"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Limit+ 4 is on pin 10 with P1224 and P1228. The Limit+ addresses fill P1221 to P1228
            ' just as the flags fill P1241 to P1248.
            curPin.Number = 10
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit+ 4"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1224"
            item.InvertSwVariable = "P1228"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            ' Limit- n lies on pin 3n + 11. Limit- 1 is on pin 14 and Limit- 4 on pin 23, each
            ' directly before the output of the same channel on pin 3n + 12.
            curPin.Number = 14
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit- 1"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1231"
            item.InvertSwVariable = "P1235"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 17
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit- 2"
            item.Type = "PNP Input, 24VDC"
            ' Limit- 2 on pin 17 reads P1232 and is inverted through P1236, four higher.
            item.ValueHwVariable = "P1232"
            item.InvertSwVariable = "P1236"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 20
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit- 3"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1233"
            item.InvertSwVariable = "P1237"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Limit- 4 is on pin 23 with P1234 and P1238. The Limit- addresses fill P1231 to
            ' P1238.
            curPin.Number = 23
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Limit- 4"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "P1234"
            item.InvertSwVariable = "P1238"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            ' Output n lies on pin 3n + 12, so Output 1 is on pin 15 and Output 4 on pin 24, the
            ' highest pin number on this plug.
            curPin.Number = 15
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            ' Outputs on this plug carry three addresses: the hardware value M766 to M769, a
            ' separate software value four higher (M770 to M773), and the invert variable P215
            ' to P218. Output 2 gives M767, M771 and P216.
            item = New Output(controller)
            item.Name = "Output 1"
            ' The outputs here are typed NPN with a 1.0A rating, unlike the PNP inputs on the same
            ' plug and the 0.5A PNP outputs on the Emergency plug.
            item.Type = "NPN Output, 24VDC/1.0A"
            item.ValueHwVariable = "M766"
            ' On this plug only the outputs get a ValueSwVariable next to the hardware variable.
            ' For Output 1 the pair is M766 and M770.
            item.ValueSwVariable = "M770"
            item.InvertSwVariable = "P215"
            ' ValueHwLowLevel 1 is set on every output of this plug and on none of its inputs.
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 18
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Output 2"
            item.Type = "NPN Output, 24VDC/1.0A"
            ' Output 2 uses M767, M771 and P216, each one above the matching address of Output 1.
            item.ValueHwVariable = "M767"
            item.ValueSwVariable = "M771"
            item.InvertSwVariable = "P216"
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 21
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Output 3"
            item.Type = "NPN Output, 24VDC/1.0A"
            ' Output 3 uses M768, M772 and P217, continuing the same run.
            item.ValueHwVariable = "M768"
            item.ValueSwVariable = "M772"
            item.InvertSwVariable = "P217"
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 24
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Output 4"
            item.Type = "NPN Output, 24VDC/1.0A"
            ' Output 4 ends the run with M769, M773 and P218. The four outputs together use M766
            ' to M773 and P215 to P218.
            item.ValueHwVariable = "M769"
            item.ValueSwVariable = "M773"
            item.InvertSwVariable = "P218"
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            ' menu tab 
            i.PlugCollection.Add(menutab.Name, menutab)

            ' menu tab
            menutab = New Plug
            ' On the Emergency plug, the axis limit contacts read M841, M842 and M843 for X, Y
            ' and Z, on pins 4, 17 and 5. Every input here has InvertSwVariable set to Nothing
            ' and ValueHwLowLevel set to 1.
            menutab.Name = "Emergency"
            ' E is this plug's short key, so its keys are built from it. Brake 1, for example, is
            ' keyed from E, 22 and Brake 1.
            menutab.Key = "E"
            menutab.PinsCollection = New Pins

            curPin = New Pin()
            ' Air valve on pin 6 and Brake 1 on pin 22 are the only outputs on this plug. The
            ' other five pins, 16, 4, 17, 5, 15 and 14, hold inputs typed as voltage-free
            ' contacts.
            curPin.Number = 6
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Air valve"
            ' Only under Main does this output get an alias and a cleared invert variable.
            ' Other applications never assign InvertSwVariable to it in this method.
            If swapp = Services.AppTypes.Main Then
                ' NameAlias never enters a key. ItemBase.GetKey is always given Name, so item
                ' keys stay the same whether or not the Main application is running; only the
                ' alias differs.
                item.NameAlias = "Air valve Main"
                item.InvertSwVariable = Nothing
            End If
            ' Type, hardware variable and level are set the same way for every application. Only
            ' the alias and the cleared invert variable depend on swapp.
            item.Type = "PNP Output, 24VDC/0.5A"
            ' Air valve's hardware variable is M967. No ValueSwVariable is set for it, unlike the
            ' outputs on the Optional plug.
            item.ValueHwVariable = "M967"
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Brake 1 is on pin 22 and uses M962. Like Air valve, it is typed PNP Output,
            ' 24VDC/0.5A.
            curPin.Number = 22
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Brake 1"
            item.Type = "PNP Output, 24VDC/0.5A"
            item.ValueHwVariable = "M962"
            ' Brake 1 is the only output on this plug given an invert variable for every
            ' application.
            item.InvertSwVariable = "P392"
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Air sensor is on pin 16 and reads M976. Under Main its alias is Emerg Air sensor
            ' Main, while its key keeps the name Air sensor.
            curPin.Number = 16
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Air sensor"
            ' Under Main this input is only aliased. Its InvertSwVariable is cleared a few
            ' lines down for every application, unlike Air valve above.
            If swapp = Services.AppTypes.Main Then item.NameAlias = "Emerg Air sensor Main"
            ' Every input on this plug is typed as a voltage-free contact, while its two outputs
            ' are typed PNP Output with a 0.5A rating.
            item.Type = "Voltage-free contact"
            item.ValueHwVariable = "M976"
            ' This assignment runs for every application, so Air sensor never carries an invert
            ' variable, whatever swapp is.
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Emerg LIM X"
            item.Type = "Voltage-free contact"
            ' Emerg LIM X reads M841. M841 to M844 give the X, Y, Z and R limit contacts
            ' consecutive addresses, although their pins 4, 17, 5 and 15 are not in order.
            item.ValueHwVariable = "M841"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 17
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Emerg LIM Y"
            item.Type = "Voltage-free contact"
            item.ValueHwVariable = "M842"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 5
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Emerg LIM Z"
            item.Type = "Voltage-free contact"
            item.ValueHwVariable = "M843"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Emerg LIM R is on pin 15 and reads M844, the address after the Z limit's M843.
            curPin.Number = 15
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Emerg LIM R"
            ' Under Main, pin 15 is shown as "Emerg LIM Z2" while its Name, and therefore its
            ' key, stays "Emerg LIM R".
            If swapp = Services.AppTypes.Main Then item.NameAlias = "Emerg LIM Z2"
            item.Type = "Voltage-free contact"
            item.ValueHwVariable = "M844"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Emerg Ext 1 on pin 14 reads M1040. Emerg power on the Joystick plug reads the next
            ' address, M1041.
            curPin.Number = 14
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Emerg Ext 1"
            item.Type = "Voltage-free contact"
            item.ValueHwVariable = "M1040"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' menu tab
            menutab = New Plug
            menutab.Name = "Joystick"
            ' J is the Joystick plug's short key, and every pin and item key on this plug is built
            ' from it.
            menutab.Key = "J"
            menutab.PinsCollection = New Pins

            curPin = New Pin()
            ' The Joystick plug holds pins 25, 18 and 24, plus pin 12 when the version check
            ' below passes.
            curPin.Number = 25
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            ' Slow/fast on pin 25 reads M977. It is the only item added to this plug that leaves
            ' ValueHwLowLevel unset; every other item here sets it to 1.
            item = New Input(controller)
            item.Name = "Slow/fast"
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M977"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 18
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            ' Terminal out 1 on pin 18, at M964, is the only Output this method adds to the
            ' Joystick plug's Pins collection.
            item = New Output(controller)
            item.Name = "Terminal out 1"
            item.Type = "PNP Output, 24VDC"
            item.ValueHwVariable = "M964"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 24
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            ' Emerg in 1 on pin 24 reads M978. Its counterpart Emerg in 2, on pin 12 with M813,
            ' exists only when the version check below passes.
            item.Name = "Emerg in 1"
            item.Type = "Voltage-free contact"
            item.ValueHwVariable = "M978"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' v31.35
            If swver > 31.35 Then
                ' Pin 12 on the Joystick plug is created only when the controller software
                ' version is strictly above 31.35. A controller reporting exactly 31.35 gets
                ' the Joystick plug without pin 12, and a version such as 31.4 gets it. The
                ' test is a plain Double comparison, so the version must reach this method as
                ' a number.
                curPin = New Pin()
                ' Code that looks up pin 12 on the Joystick plug has to expect it to be missing
                ' whenever swver is 31.35 or lower.
                curPin.Number = 12
                curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
                item = New Input(controller)
                item.Name = "Emerg in 2"
                item.Type = "Voltage-free contact"
                item.ValueHwVariable = "M813"
                item.InvertSwVariable = Nothing
                item.ValueHwLowLevel = 1
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
                curPin.Item = item
                menutab.PinsCollection.Add(curPin.Number, curPin)

                ' item is reused for a new Output, while curPin still refers to the Emerg in 2
                ' pin. This item's Pin and Key therefore take pin 12 from it, and its key is built
                ' from J, 12 and Enable Emerg in 2.
                item = New Output(controller)
                item.Name = "Enable Emerg in 2"
                item.Type = "Internal"
                ' The hardware variable here is the parameter P1344 rather than an M address, and
                ' Type marks the item as Internal instead of naming a connector signal.
                item.ValueHwVariable = "P1344"
                item.InvertSwVariable = Nothing
                item.ValueHwLowLevel = 1
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            End If

            curPin = New Pin()
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Emerg power"
            item.Type = "Voltage-free contact"
            item.ValueHwVariable = "M1041"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            ' item.Pin is set to the literal 0 instead of being copied from curPin.Number, as the
            ' other Joystick pins do.
            item.Pin = 0
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' menu tab
            menutab = New Plug
            ' EXE 1 is the first encoder connector. Its display name is also its PlugCollection
            ' key and the item.Plug text of its six items.
            menutab.Name = "EXE 1"
            ' E1 is the short key. EXE 2 to EXE 5 use E2 to E5, so the encoder plugs differ in
            ' their keys only by this digit.
            menutab.Key = "E1"
            menutab.PinsCollection = New Pins

            ' Connectors EXE 1 to EXE 4 share one pin layout: pin 10 readhead limit, pin 11
            ' LimitP, pin 3 fail, pins 6 and 5 inputs A and B, and pin 4 the reference mark.
            ' For channel n, the addresses are P125n inverted by P125(n+4), P126n inverted by
            ' P126(n+4), M82n, and M3n17 to M3n19. EXE 3 gives P1253/P1257, P1263/P1267, M823
            ' and M3317 to M3319.
            curPin = New Pin()
            ' Every EXE plug has its Readhead Limit on pin 10. Channel 1 reads P1251 and is
            ' inverted through P1255.
            curPin.Number = 10
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead Limit 1"
            item.Type = "NPN Input, TTL Level"
            item.ValueHwVariable = "P1251"
            item.InvertSwVariable = "P1255"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' LimitP sits on pin 11 and reads P126n. Channel 1 gives P1261 with invert P1265.
            curPin.Number = 11
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead LimitP 1"
            item.Type = "NPN Input, TTL Level"
            item.ValueHwVariable = "P1261"
            item.InvertSwVariable = "P1265"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' EXE Fail n on pin 3 reads M82n, so EXE 1 reads M821 and EXE 4 reads M824.
            curPin.Number = 3
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "EXE Fail 1"
            item.Type = "NPN Input, TTL Level"
            item.ValueHwVariable = "M821"
            ' Inputs given InvertSwVariable = Nothing have no software inversion address. Only
            ' the readhead limit inputs on the EXE plugs carry one.
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            ' Input A is on pin 6 and Input B on pin 5. B's pin is numbered below A's although B
            ' is added after it.
            curPin.Number = 6
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input A 1"
            ' The A, B and reference-mark signals of one channel use three consecutive
            ' addresses, M3n17, M3n18 and M3n19. Keep them together when renumbering a
            ' channel.
            item.Type = "RS422, TTL"
            ' Channel 1 places A, B and the reference mark at M3117, M3118 and M3119.
            item.ValueHwVariable = "M3117"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 5
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input B 1"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3118"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            ' Ref. Mark on pin 4 completes the six pins of EXE 1: 10, 11, 3, 6, 5 and 4.
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Mark 1"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3119"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' menu tab
            menutab = New Plug
            menutab.Name = "EXE 2"
            ' E2 is the short key of the second encoder plug. Its six pins repeat the numbers used
            ' on EXE 1, which is allowed because each plug has its own Pins collection.
            menutab.Key = "E2"
            menutab.PinsCollection = New Pins

            ' Same layout as EXE 1, with n = 2 in every address.
            curPin = New Pin()
            curPin.Number = 10
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead Limit 2"
            item.Type = "NPN Input, TTL Level"
            ' Readhead Limit 2 reads P1252 and is inverted through P1256.
            item.ValueHwVariable = "P1252"
            item.InvertSwVariable = "P1256"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 11
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead LimitP 2"
            item.Type = "NPN Input, TTL Level"
            ' Readhead LimitP 2 reads P1262 and is inverted through P1266.
            item.ValueHwVariable = "P1262"
            item.InvertSwVariable = "P1266"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 3
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "EXE Fail 2"
            item.Type = "NPN Input, TTL Level"
            ' EXE Fail 2 reads M822, following M82n.
            item.ValueHwVariable = "M822"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 6
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input A 2"
            item.Type = "RS422, TTL"
            ' Channel 2 uses M3217 to M3219, the M32 block that also holds X51 Fault Input 2 at
            ' M3223.
            item.ValueHwVariable = "M3217"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 5
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input B 2"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3218"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Mark 2"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3219"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' menu tab
            menutab = New Plug
            menutab.Name = "EXE 3"
            ' E3 is the short key of the third encoder plug. Its keys start from E3 in the same
            ' way as E1 and E2.
            menutab.Key = "E3"
            menutab.PinsCollection = New Pins

            ' Same layout as EXE 1, with n = 3 in every address.
            curPin = New Pin()
            curPin.Number = 10
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead Limit 3"
            item.Type = "NPN Input, TTL Level"
            ' EXE 3 follows the EXE pattern with n = 3: P1253 inverted through P1257.
            item.ValueHwVariable = "P1253"
            item.InvertSwVariable = "P1257"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 11
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead LimitP 3"
            item.Type = "NPN Input, TTL Level"
            item.ValueHwVariable = "P1263"
            item.InvertSwVariable = "P1267"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 3
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "EXE Fail 3"
            item.Type = "NPN Input, TTL Level"
            ' EXE Fail 3 reads M823.
            item.ValueHwVariable = "M823"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 6
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input A 3"
            item.Type = "RS422, TTL"
            ' Channel 3 uses M3317 to M3319. X51 Fault Input 3 reads M3323 from the same block.
            item.ValueHwVariable = "M3317"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 5
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input B 3"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3318"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Mark 3"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3319"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' menu tab
            menutab = New Plug
            ' EXE 4 is the last connector whose addresses follow the channel pattern. EXE 5 below
            ' keeps the pin layout but not the addresses.
            menutab.Name = "EXE 4"
            menutab.Key = "E4"
            menutab.PinsCollection = New Pins

            ' Same layout as EXE 1, with n = 4 in every address.
            curPin = New Pin()
            curPin.Number = 10
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead Limit 4"
            item.Type = "NPN Input, TTL Level"
            ' With n = 4, the values are P1254 inverted through P1258 here and P1264 through P1268
            ' on pin 11. Together the four plugs use all of P1251 to P1258 and P1261 to P1268.
            item.ValueHwVariable = "P1254"
            item.InvertSwVariable = "P1258"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 11
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Readhead LimitP 4"
            item.Type = "NPN Input, TTL Level"
            item.ValueHwVariable = "P1264"
            item.InvertSwVariable = "P1268"
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 3
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "EXE Fail 4"
            item.Type = "NPN Input, TTL Level"
            ' EXE Fail 4 reads M824, the last of M821 to M824.
            item.ValueHwVariable = "M824"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 6
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input A 4"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3417"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 5
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Input B 4"
            item.Type = "RS422, TTL"
            item.ValueHwVariable = "M3418"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)

            curPin = New Pin()
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "Ref. Mark 4"
            item.Type = "RS422, TTL"
            ' Ref. Mark 4 reads M3419, so channel 4 ends on the same pin 4 as the other encoder
            ' plugs.
            item.ValueHwVariable = "M3419"
            item.InvertSwVariable = Nothing
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' The EXE 5 connector is added only when the Main application is running; every
            ' other application gets four encoder connectors. Its addresses stand apart from
            ' the EXE 1 to 4 pattern (the M36xx block, M826, and P2015 to P2018). They cannot
            ' be worked out from the channel number and have to be written out as they are.
            If swapp = Services.AppTypes.Main Then
                ' menu tab
                menutab = New Plug
                ' EXE 5 is in the table only when swapp is Main. Any lookup of the name EXE 5 or
                ' the key E5 has to handle its absence under other applications.
                menutab.Name = "EXE 5"
                menutab.Key = "E5"
                menutab.PinsCollection = New Pins

                ' EXE 5 keeps the EXE 1 to 4 pin layout, so only its addresses differ from the
                ' other encoder plugs.
                curPin = New Pin()
                curPin.Number = 10
                curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
                item = New Input(controller)
                item.Name = "Readhead Limit 5"
                item.Type = "NPN Input, TTL Level"
                ' Unlike EXE 1 to 4, Readhead Limit 5 has its value and invert addresses side by
                ' side, P2015 and P2016, instead of four apart.
                item.ValueHwVariable = "P2015"
                item.InvertSwVariable = "P2016"
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

                curPin.Item = item
                menutab.PinsCollection.Add(curPin.Number, curPin)
                curPin = New Pin()
                curPin.Number = 11
                curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
                item = New Input(controller)
                item.Name = "Readhead LimitP 5"
                item.Type = "NPN Input, TTL Level"
                ' Readhead LimitP 5 reads P2017 and is inverted through P2018, continuing the same
                ' run of four parameters.
                item.ValueHwVariable = "P2017"
                item.InvertSwVariable = "P2018"
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

                curPin.Item = item
                menutab.PinsCollection.Add(curPin.Number, curPin)
                curPin = New Pin()
                curPin.Number = 3
                curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
                item = New Input(controller)
                item.Name = "EXE Fail 5"
                item.Type = "NPN Input, TTL Level"
                ' EXE Fail 5 reads M826, while the M82n pattern would have given M825.
                item.ValueHwVariable = "M826"
                item.InvertSwVariable = Nothing
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

                curPin.Item = item
                menutab.PinsCollection.Add(curPin.Number, curPin)
                curPin = New Pin()
                curPin.Number = 6
                curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
                item = New Input(controller)
                item.Name = "Input A 5"
                item.Type = "RS422, TTL"
                ' The M3n17 pattern would give M3517 for channel 5; this plug uses M3617 to M3619
                ' instead.
                item.ValueHwVariable = "M3617"
                item.InvertSwVariable = Nothing
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

                curPin.Item = item
                menutab.PinsCollection.Add(curPin.Number, curPin)
                curPin = New Pin()
                curPin.Number = 5
                curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
                item = New Input(controller)
                item.Name = "Input B 5"
                item.Type = "RS422, TTL"
                item.ValueHwVariable = "M3618"
                item.InvertSwVariable = Nothing
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

                curPin.Item = item
                menutab.PinsCollection.Add(curPin.Number, curPin)

                curPin = New Pin()
                curPin.Number = 4
                curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
                item = New Input(controller)
                item.Name = "Ref. Mark 5"
                item.Type = "RS422, TTL"
                item.ValueHwVariable = "M3619"
                item.InvertSwVariable = Nothing
                item.Pin = curPin.Number
                item.Plug = menutab.Name
                item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

                curPin.Item = item
                menutab.PinsCollection.Add(curPin.Number, curPin)
                ' menu tab
                i.PlugCollection.Add(menutab.Name, menutab)
            End If

            ' menu tab
            menutab = New Plug
            ' On the 8 IN / 8 OUT plug, inputs In 1 to In 8 sit on pins 1, 2, 4, 5, 7, 8, 10
            ' and 11 and read M138 to M145. Outputs Out 1 to Out 8 sit on pins 14 to 18, 20,
            ' 21 and 23 and use M130 to M137. In n reads M(137+n) and Out n uses M(129+n), so
            ' In 6 reads M143 and Out 3 uses M132.
            menutab.Name = "8 IN / 8 OUT"
            ' 8IO is the short key for every pin and item key of this plug. In 1, for example, is
            ' keyed from 8IO, 1 and In 1.
            menutab.Key = "8IO"
            menutab.PinsCollection = New Pins

            curPin = New Pin()
            ' The inputs sit on pins in pairs with every third pin skipped: 1, 2, 4, 5, 7, 8, 10
            ' and 11.
            curPin.Number = 1
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 1"
            ' Under Main, the generic In and Out names get a function alias and the invert
            ' variable is cleared. Outputs Out 5 to Out 8 get no alias, only the cleared
            ' invert variable.
            If swapp = Services.AppTypes.Main Then
                ' Under Main, In 1 and In 2 at M138 and M139 are shown as door 1 closed and open,
                ' and In 3 and In 4 as the same pair for door 2.
                item.NameAlias = "Door(1) closed"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M138"
            ' Every item on this plug uses ValueHwLowLevel 0, while the outputs on the
            ' Optional, Emergency and Joystick plugs use 1. A new channel added here should
            ' take its value from this block.
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 2
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 2"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Door(1) open"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M139"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 3"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Door(2) closed"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M140"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 5
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 4"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Door(2) open"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M141"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 7
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 5"
            If swapp = Services.AppTypes.Main Then
                ' In 5 on pin 7 reads M142. Under Main it is shown as Key switch, and its key
                ' still uses In 5.
                item.NameAlias = "Key switch"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M142"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 8
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 6"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Air sensor Clamp"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M143"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 10
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 7"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Doors error"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M144"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 11
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            item.Name = "In 8"
            If swapp = Services.AppTypes.Main Then
                ' In 8 on pin 11 reads M145 and is the last input. Under Main it is shown as
                ' Radiation.
                item.NameAlias = "Radiation"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M145"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Out 1 starts the outputs on pin 14. They continue on 15 to 18, skip pins 19 and 22,
            ' and end on 23.
            curPin.Number = 14
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Out 1"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Door(1) cmd"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M130"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 15
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Out 2"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Door(2) cmd"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M131"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 16
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Out 3"
            If swapp = Services.AppTypes.Main Then
                ' Under Main, Out 3 at M132 is shown as FW running and Out 4 at M133 as Cabin
                ' light.
                item.NameAlias = "FW running"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M132"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 17
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Out 4"
            If swapp = Services.AppTypes.Main Then
                item.NameAlias = "Cabin light"
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M133"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 18
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            ' Out 5 to Out 8 keep their generic names in every application; under Main only
            ' their invert variable is cleared.
            item.Name = "Out 5"
            If swapp = Services.AppTypes.Main Then
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M134"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 20
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Out 6"
            If swapp = Services.AppTypes.Main Then
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M135"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 21
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Out 7"
            If swapp = Services.AppTypes.Main Then
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M136"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            ' Out 8 on pin 23 reads M137 and is the highest pin on this plug.
            curPin.Number = 23
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "Out 8"
            If swapp = Services.AppTypes.Main Then
                item.InvertSwVariable = Nothing
            End If
            item.Type = "PNP Input, 24VDC"
            item.ValueHwVariable = "M137"
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' pics //////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
            menutab = New Plug
            ' Most PICS entries are outputs with separate hardware and software addresses. For
            ' EMERG, PPOFF, ERROR and HALT the software address is the hardware address plus
            ' 8, so M988 pairs with M996 and M984 with M992. PDAMP (M985 with M915) and LED
            ' OFF (M991 with P297) break that rule. READ has no software address.
            menutab.Name = "PICS"
            ' PICS is given an empty short key, unlike every other plug in this method, and its
            ' pin and item keys are built from it.
            menutab.Key = ""
            menutab.PinsCollection = New Pins

            curPin = New Pin()
            ' Pins 1, 2, 4 and 6 to 9 hold outputs, pin 5 holds SYNC, and pin 3 is not used on
            ' this plug.
            curPin.Number = 1
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            ' Type is set to Nothing for every PICS entry, so they carry no connector
            ' description.
            item.Name = "EMERG"
            item.Type = Nothing
            ' EMERG uses M988 as its hardware variable and M996, eight higher, as its software
            ' variable.
            item.ValueHwVariable = "M988"
            item.ValueSwVariable = "M996"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 2
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "PPOFF"
            item.Type = Nothing
            ' PPOFF pairs M984 with M992, eight higher.
            item.ValueHwVariable = "M984"
            item.ValueSwVariable = "M992"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 4
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "ERROR"
            item.Type = Nothing
            ' ERROR pairs M987 with M995.
            item.ValueHwVariable = "M987"
            item.ValueSwVariable = "M995"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 6
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "HALT"
            item.Type = Nothing
            ' HALT pairs M986 with M994.
            item.ValueHwVariable = "M986"
            item.ValueSwVariable = "M994"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 7
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "PDAMP"
            item.Type = Nothing
            item.ValueHwVariable = "M985"
            ' PDAMP pairs M985 with M915, not with M993 as the plus-eight rule would give.
            item.ValueSwVariable = "M915"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 8
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "LED OFF"
            item.Type = Nothing
            item.ValueHwVariable = "M991"
            ' LED OFF pairs M991 with the parameter P297 rather than with an M address.
            item.ValueSwVariable = "P297"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 9
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Output(controller)
            item.Name = "READ"
            item.Type = Nothing
            ' READ reads M997, and its software variable is set to Nothing explicitly.
            item.ValueHwVariable = "M997"
            item.ValueSwVariable = Nothing
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            curPin = New Pin()
            curPin.Number = 5
            curPin.Key = Pin.GetKey(menutab.Key, curPin.Number)
            item = New Input(controller)
            ' SYNC is the only input on this plug and the only PICS entry with ValueHwLowLevel
            ' 0.
            item.Name = "SYNC"
            item.Type = Nothing
            ' SYNC on pin 5 reads M311, outside the M984 to M997 range used by the PICS outputs.
            item.ValueHwVariable = "M311"
            item.ValueSwVariable = Nothing
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 0
            item.Pin = curPin.Number
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            curPin.Item = item
            menutab.PinsCollection.Add(curPin.Number, curPin)
            ' menu tab
            i.PlugCollection.Add(menutab.Name, menutab)
            ' end pics //////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////

            ' internal
            item = New Input(controller)
            ' The internal items below reuse menutab and curPin left over from the PICS block.
            ' item.Plug is therefore PICS, and each key is built from the PICS short key and pin
            ' 5, the number on SYNC's Pin.
            item.Name = "PRO Relais"
            item.Type = "Internal signal"
            ' PRO Relais reads M1043. M1040 to M1043 run across Emerg Ext 1, Emerg power, BASE
            ' Relais and PRO Relais.
            item.ValueHwVariable = "M1043"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = Nothing
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            item = New Input(controller)
            item.Name = "BASE Relais"
            item.Type = "Internal signal"
            item.ValueHwVariable = "M1042"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = Nothing
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)
            item = New Output(controller)
            item.Name = "Override"
            item.Type = "Internal signal"
            ' Override uses M966, one below Air valve's M967 on the Emergency plug.
            item.ValueHwVariable = "M966"
            item.InvertSwVariable = Nothing
            item.ValueHwLowLevel = 1
            item.Pin = Nothing
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            item = New Output(controller)
            item.Name = "D Overtorque"
            ' The overtorque and axis-enabled outputs below set no ValueHwLowLevel, unlike the
            ' relay and override items above, which set 1.
            item.Type = Nothing
            item.ValueHwVariable = "M743"
            item.ValueSwVariable = Nothing
            item.InvertSwVariable = Nothing
            item.Pin = Nothing
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            item = New Output(controller)
            item.Name = "E Overtorque"
            item.Type = Nothing
            ' E Overtorque's M747 is D Overtorque's M743 plus 4, the same step as from M740 to
            ' M744 for the axis-enabled items.
            item.ValueHwVariable = "M747"
            item.ValueSwVariable = Nothing
            item.InvertSwVariable = Nothing
            item.Pin = Nothing
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            item = New Output(controller)
            item.Name = "D axis enabled"
            item.Type = Nothing
            item.ValueHwVariable = "M740"
            ' D axis enabled uses M740 as both its hardware and its software variable.
            item.ValueSwVariable = "M740"
            item.InvertSwVariable = Nothing
            item.Pin = Nothing
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)

            item = New Output(controller)
            item.Name = "E axis enabled"
            item.Type = Nothing
            item.ValueHwVariable = "M744"
            ' E axis enabled uses M744 for both variables in the same way, four above D.
            item.ValueSwVariable = "M744"
            item.InvertSwVariable = Nothing
            item.Pin = Nothing
            item.Plug = menutab.Name
            item.Key = ItemBase.GetKey(menutab.Key, curPin.Number, item.Name)


            ' The caller receives the filled table. The plugs, pins and items inside it were
            ' all created by this call; only controller is shared with the caller.
            Return i
        End Function

#End Region

    End Class

End Namespace
