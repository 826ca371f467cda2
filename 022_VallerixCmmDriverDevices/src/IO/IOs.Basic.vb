Namespace IO


Partial Public Class IOs
    Implements IIOs

    ''' <summary>
    ''' Builds the basic set of plugs, pins and I/O items.
    ''' </summary>
    Public Shared Function CreateIOsBasic(ByVal swver As Double, ByVal swapp As Vallerix.Services.AppTypes, _
                                          ByVal controller As Vallerix.BrileLin.Driver.Controller) As IOs
        ' Every call builds new plugs, pins and items, so the returned IOs shares nothing with
        ' earlier results. swver only decides whether "Emerg in 2" is built. swapp only matters
        ' when it is MGI, which adds aliases, clears some invert variables and adds the EXE 5
        ' plug. controller is passed to every Input and Output.
        Dim Here As IOs = New IOs() With { _
        .PlugCollection = New Plugs _
        }

        ' Holds the item being built. It is typed as IItem, so the With blocks below can set Name,
        ' NameAlias, InvertSwVariable, ValueHwLowLevel, Pin, Plug and Key on an Input or an Output
        ' alike. ValueSwVariable is only set in initializers on the concrete type. Once an item
        ' has been stored through aPin.Item, reassigning iTem to the next item leaves the stored
        ' one where it is.
        Dim iTem As IItem
        ' Points at the pin being built. A fresh Pin is created before every block, so setting Key
        ' and Item on it never touches a pin already stored in a plug's Pins collection. In every
        ' block except Emerg power, Number is set in the initializer, before Pin.GetKey reads it.
        Dim aPin As Pin
        ' The plug under construction. Each plug is filled with all its pins and added to
        ' Here.PlugCollection before ptS is pointed at the next New Plug. A pin added after that
        ' reassignment would land on the next plug instead.
        Dim ptS As Plug = New Plug With { _
            .Name = "Optional X51", _
            .Key = "X51", _
            .PinsCollection = New Pins _
        }

        ' Fault Input n reads M3n23 and inverts with P3n20. Channel 1 gives M3123 and P3120, and
        ' channel 4 gives M3423 and P3420. No ValueHwLowLevel is set on these inputs, so they keep
        ' the default of Input.
        aPin = New Pin With { _
            .Number = 1}
        ' A pin key combines the plug key with the pin number. The same number on two plugs
        ' therefore still gives two distinct keys, for example 25 and 12 on both the Machine
        ' Interface and the Joystick.
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Plug takes the plug's display Name, "Optional X51", not its short Key "X51". The item
        ' therefore names its plug the same way Here.PlugCollection is keyed, while the pin and
        ' item keys are built from the short key. Pin copies the number already set on aPin.
        iTem = New Input(controller) With { _
                .Name = "Fault Input 1", _
                .Type = "Input, 24VDC", _
                .ValueHwVariable = "M3123", _
                .InvertSwVariable = "P3120", _
                .Pin = aPin.Number, _
                .Plug = ptS.Name}
        ' The key is set after the initializer because it needs both Name and the pin number. It
        ' adds the item name to the plug key and pin number, so renaming an item changes its key.
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        ' Links the pin to its item. Nothing here gives the item a reference back to the Pin
        ' object. It only carries the pin number and plug name set in its initializer, and those
        ' two values are what tie it to its pin.
        aPin.Item = iTem
        ' Pins are keyed by their number, so a number may occur only once per plug. Number must be
        ' set before this Add.
        ptS.PinsCollection.Add(aPin.Number, aPin)

        ' Fault Input 2 to 4 repeat the first block with the pin number equal to the channel
        ' number, so pin 3 carries Fault Input 3, which reads M3323 and inverts with P3320.
        aPin = New Pin With { _
            .Number = 2}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Fault Input 2 reads M3223, from the same M32xx block as the EXE 2 counter inputs M3217
        ' to M3219. Channel 1 likewise shares M31xx with EXE 1.
        iTem = New Input(controller) With { _
                .Name = "Fault Input 2", _
                .Type = "Input, 24VDC", _
                .ValueHwVariable = "M3223", _
                .InvertSwVariable = "P3220", _
                .Pin = aPin.Number, _
                .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ' Each Add comes after both Key and Item are set on the pin, so a pin is fully built by
        ' the time it enters the collection.
        ptS.PinsCollection.Add(aPin.Number, aPin)

        aPin = New Pin With { _
            .Number = 3}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
                .Name = "Fault Input 3", _
                .Type = "Input, 24VDC", _
                .ValueHwVariable = "M3323", _
                .InvertSwVariable = "P3320", _
                .Pin = aPin.Number, _
                .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        aPin = New Pin With { _
            .Number = 4}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
                .Name = "Fault Input 4", _
                .Type = "Input, 24VDC", _
                .ValueHwVariable = "M3423", _
                .InvertSwVariable = "P3420", _
                .Pin = aPin.Number, _
                .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ' After this Add, X51 holds four pins, numbers 1 to 4, with one Input on each, all of the
        ' type "Input, 24VDC".
        ptS.PinsCollection.Add(aPin.Number, aPin)

        ' Plugs are keyed by Name, so each plug name must be unique within this set. A plug is
        ' added only once all of its pins are in place.
        Here.PlugCollection.Add(ptS.Name, ptS)


        ' ptS now moves on to the Machine Interface. X51 is already stored in Here.PlugCollection,
        ' so replacing the reference leaves it unchanged. This plug gets 14 pins, numbers 4, 5,
        ' 17, 12, 13, 25, 10, 11, 23, 6, 22, 16, 20 and 14. They are all distinct, as the
        ' number-keyed Pins collection needs.
        ptS = New Plug With { _
            .Name = "Machine Interface", _
            .Key = "M", _
            .PinsCollection = New Pins _
        }
        ' On this plug, each reference flag and limit switch has an invert variable equal to its
        ' value variable plus 4. Ref. Flag 1 reads P1241 and inverts with P1245, and Limit- 3
        ' reads P1233 and inverts with P1237. Pins are added in axis order, not pin order, and the
        ' key comes from the number alone.
        aPin = New Pin With { _
            .Number = 4}
        ' Each axis places its three inputs at a fixed offset. Axis 1 uses pins 4, 12 and 10 for
        ' Ref. Flag, Limit+ and Limit-, axis 2 is one higher on each (5, 13, 11), and axis 3 is
        ' thirteen higher than axis 1 (17, 25, 23).
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' The Ref. Flag and limit inputs are PNP types and, like the X51 inputs, set no
        ' ValueHwLowLevel, so they keep Input's default. The parentheses around aPin on the Pin
        ' line do not change the value read.
        iTem = New Input(controller) With { _
            .Name = "Ref. Flag 1", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1241", _
            .InvertSwVariable = "P1245", _
            .Pin = (aPin).Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        aPin = New Pin With { _
            .Number = 5}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)

        iTem = New Input(controller) With { _
            .Name = "Ref. Flag 2", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1242", _
            .InvertSwVariable = "P1246", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        aPin = New Pin With { _
            .Number = 17}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Ref. Flag 3", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1243", _
            .InvertSwVariable = "P1247", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        aPin = New Pin With { _
            .Number = 12}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Limit+ n reads P122n and Limit- n reads P123n, next to the Ref. Flag variables P124n. In
        ' all three the last digit is the axis number, so Limit+ 2 below reads P1222.
        iTem = New Input(controller) With { _
            .Name = "Limit+ 1", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1221", _
            .InvertSwVariable = "P1225", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 13}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Limit+ 2", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1222", _
            .InvertSwVariable = "P1226", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 25}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Limit+ 3", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1223", _
            .InvertSwVariable = "P1227", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 10}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Limit- 1", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1231", _
            .InvertSwVariable = "P1235", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 11}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Limit- 2", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1232", _
            .InvertSwVariable = "P1236", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 23}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Limit- 3", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "P1233", _
            .InvertSwVariable = "P1237", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        ' The air valve is the first Output on this plug. It and the two brakes read the M96x
        ' variables M967, M962 and M963, while the inputs above read P variables.
        aPin = New Pin With { _
            .Number = 6}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Built without an initializer so that the MGI test can sit among the property settings
        ' inside the With block.
        iTem = New Output(controller)
        With iTem
            .Name = "Air valve"
            ' Under MGI the air valve gets the alias "Air valve Main" and its invert variable is
            ' cleared. For other application types this block sets no InvertSwVariable, so the
            ' Output keeps the value it starts with.
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Air valve Main"
                ' Clearing stores Nothing, the same value many inputs on other plugs are given, so
                ' code that reads InvertSwVariable has to expect Nothing for this item under MGI.
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Output, 24VDC/0.5A"
            .ValueHwVariable = "M967"
            ' EwLow and EwHigh are named without a qualifier throughout this method. EwLow goes to
            ' the outputs on this plug and the Joystick, to the voltage-free contacts and to the
            ' PICS outputs. EwHigh goes only to the 8 IN / 8 OUT items and SYNC.
            .ValueHwLowLevel = EwLow
            .Pin = aPin.Number
            .Plug = ptS.Name
            ' The key is built last in this block because GetKey reads .Name, and placing it
            ' before the .Name line would use an unset name. The key uses Name, not NameAlias, so
            ' it is the same for MGI and for every other application type.
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        ' Brake 1 takes pin 22 and Brake 2 pin 20, with the Air sensor on pin 16 added between
        ' them, so the collection order here does not follow pin order either.
        aPin = New Pin With { _
            .Number = 22}
        ' Brake 1 and Brake 2 are the only outputs on this plug with an invert variable, P392 and
        ' P393. Like the air valve, they use EwLow.
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller) With { _
            .Name = "Brake 1", _
            .Type = "PNP Output, 24VDC/0.5A", _
            .ValueHwVariable = "M962", _
            .InvertSwVariable = "P392", _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 16}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' The Air sensor is an Input placed between the two brake Outputs. It is built with a With
        ' block so the MGI alias can be set with a single-line If.
        iTem = New Input(controller)
        With iTem
            .Name = "Air sensor"
            ' Only the alias depends on MGI here. The invert variable is cleared below for every
            ' application type.
            If swapp = Vallerix.Services.AppTypes.MGI Then .NameAlias = "Emerg Air sensor Main"
            .Type = "Voltage-free contact"
            .ValueHwVariable = "M976"
            .InvertSwVariable = Nothing
            .ValueHwLowLevel = EwLow
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        ' Brake 2 mirrors Brake 1 with each variable one higher: M963 in place of M962, and P393
        ' in place of P392.
        aPin = New Pin With { _
            .Number = 20}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller) With { _
            .Name = "Brake 2", _
            .Type = "PNP Output, 24VDC/0.5A", _
            .ValueHwVariable = "M963", _
            .InvertSwVariable = "P393", _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        ' Emerg Ext 1 on pin 14 reads M1040. Emerg power on the Joystick reads M1041 and BASE
        ' Relais reads M1042, a run of consecutive variables spread over different plugs.
        aPin = New Pin With { _
            .Number = 14}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' The voltage-free contacts on this plug have no invert variable and use EwLow as their
        ' hardware low level.
        iTem = New Input(controller) With { _
            .Name = "Emerg Ext 1", _
            .Type = "Voltage-free contact", _
            .ValueHwVariable = "M1040", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        ' Adds the Machine Interface as the second plug, once all 14 pins are in place.
        Here.PlugCollection.Add(ptS.Name, ptS)


        ' The Joystick plug holds pin 12 only when the firmware test below passes. Its last entry
        ' is Emerg power on the pin with no number set.
        ptS = New Plug With { _
             .Name = "Joystick", _
             .Key = "J", _
             .PinsCollection = New Pins _
         }
        ' Pins join the Joystick in the order 25, 18 and 24, then 12 when the version test passes,
        ' and last the pin whose number is never set.
        aPin = New Pin With { _
            .Number = 25}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Slow/fast sets no ValueHwLowLevel, so it keeps the default of Input, while the other
        ' Joystick items use EwLow.
        iTem = New Input(controller) With { _
            .Name = "Slow/fast", _
            .Type = "PNP Input, 24VDC", _
            .ValueHwVariable = "M977", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
           .Number = 18}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Terminal out 1 is the only Output added to the Joystick's pins. It reads M964, in the
        ' same M96x run as the Machine Interface outputs, and uses EwLow.
        iTem = New Output(controller) With { _
            .Name = "Terminal out 1", _
            .Type = "PNP Output, 24VDC", _
            .ValueHwVariable = "M964", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
           .Number = 24}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Emerg in 1 on pin 24 reads M978 and is built for every firmware version. Only Emerg in 2
        ' depends on swver.
        iTem = New Input(controller) With { _
            .Name = "Emerg in 1", _
            .Type = "Voltage-free contact", _
            .ValueHwVariable = "M978", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        ' The test is strictly greater, so firmware 31.35 gets no "Emerg in 2" on Joystick pin 12
        ' and 31.36 does. swver is a Double, so a version read as 31.35 equals this literal and
        ' stays excluded.
        If swver > 31.35 Then
            ' swver is read nowhere else in this method, so it affects only what this block
            ' builds.
            aPin = New Pin With { _
               .Number = 12}
            aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
            ' Emerg in 2 reads M813, apart from the M978 of Emerg in 1. Like Emerg in 1, it is a
            ' voltage-free contact with EwLow.
            iTem = New Input(controller) With { _
                .Name = "Emerg in 2", _
                .Type = "Voltage-free contact", _
                .ValueHwVariable = "M813", _
                .InvertSwVariable = Nothing, _
                .ValueHwLowLevel = EwLow, _
                .Pin = aPin.Number, _
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
            aPin.Item = iTem
            ptS.PinsCollection.Add(aPin.Number, aPin)
            ' This Output shares plug key J and pin 12 with Emerg in 2, so the key built for it
            ' differs from that item's key only in the name part. Its Type is "Internal" and its
            ' hardware variable is P1344, a P variable where the Joystick inputs use M variables.
            iTem = New Output(controller) With { _
                .Name = "Enable Emerg in 2", _
                .Type = "Internal", _
                .ValueHwVariable = "P1344", _
                .InvertSwVariable = Nothing, _
                .ValueHwLowLevel = EwLow, _
                .Pin = aPin.Number, _
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        End If


        ' No Number is set, so this pin keeps the default number of Pin, and both GetKey and the
        ' Add below use that default. The item's Pin is written as the literal 0, not read from
        ' aPin.Number.
        aPin = New Pin
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Emerg power", _
            .Type = "Voltage-free contact", _
            .ValueHwVariable = "M1041", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = 0, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        ' Adds the Joystick as the third plug, after the optional pin 12 and the unnumbered pin
        ' are in place.
        Here.PlugCollection.Add(ptS.Name, ptS)


        ' EXE 1 to 3 share one pin layout: 10, 11, 3, 6, 5 and 4. Only the variables change with
        ' the channel n. Readhead Limit reads P125n and inverts with P125(n+4), and LimitP reads
        ' P126n and inverts with P126(n+4). EXE Fail reads M82n, and the counter inputs read M3n17
        ' to M3n19. For EXE 2 that gives P1252/P1256, P1262/P1266, M822 and M3217 to M3219.
        ptS = New Plug With { _
             .Name = "EXE 1", _
             .Key = "E1", _
             .PinsCollection = New Pins _
         }
        aPin = New Pin With { _
            .Number = 10}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Readhead Limit and LimitP set no ValueHwLowLevel either. Every item on the EXE plugs,
        ' EXE 5 included, therefore keeps Input's default, unlike the voltage-free contacts, which
        ' use EwLow.
        iTem = New Input(controller) With { _
            .Name = "Readhead Limit 1", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "P1251", _
            .InvertSwVariable = "P1255", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 11}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Readhead LimitP 1", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "P1261", _
            .InvertSwVariable = "P1265", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 3}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' EXE Fail and the RS422 counter inputs have no invert variable and set no
        ' ValueHwLowLevel.
        iTem = New Input(controller) With { _
            .Name = "EXE Fail 1", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "M821", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 6}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Input A, Input B and Ref. Mark map to the counter variables ending in 17, 18 and 19, on
        ' pins 6, 5 and 4, so Ref. Mark 1 on pin 4 reads M3119. Fault Input 1 on X51 reads M3123
        ' from the same M31xx block.
        iTem = New Input(controller) With { _
            .Name = "Input A 1", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3117", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 5}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Input B 1", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3118", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 4}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Ref. Mark 1", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3119", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        ' Adds EXE 1. Every item name carries the channel digit, so names stay distinct across the
        ' EXE plugs, and their keys differ in both the plug key and the name.
        Here.PlugCollection.Add(ptS.Name, ptS)


        ' EXE 2 repeats the EXE 1 block with key E2, the suffix 2 on every name, and the variables
        ' shifted to channel 2. The EXE blocks are separate copies, so a layout change has to be
        ' made in each of them, EXE 5 included.
        ptS = New Plug With { _
             .Name = "EXE 2", _
             .Key = "E2", _
             .PinsCollection = New Pins _
         }
        aPin = New Pin With { _
            .Number = 10}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Readhead Limit 2", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "P1252", _
            .InvertSwVariable = "P1256", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 11}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Readhead LimitP 2", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "P1262", _
            .InvertSwVariable = "P1266", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)

        aPin = New Pin With { _
            .Number = 3}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "EXE Fail 2", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "M822", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 6}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Input A 2", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3217", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 5}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Input B 2", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3218", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 4}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Ref. Mark 2", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3219", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        Here.PlugCollection.Add(ptS.Name, ptS)

        ' Traced for EXE 3: Readhead Limit 3 reads P1253 and inverts with P1257, and LimitP 3
        ' reads P1263 and inverts with P1267. EXE Fail 3 reads M823, and Input A 3 to Ref. Mark 3
        ' read M3317 to M3319.
        ptS = New Plug With { _
             .Name = "EXE 3", _
             .Key = "E3", _
             .PinsCollection = New Pins _
         }
        aPin = New Pin With { _
            .Number = 10}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Readhead Limit 3", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "P1253", _
            .InvertSwVariable = "P1257", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 11}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Readhead LimitP 3", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "P1263", _
            .InvertSwVariable = "P1267", _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 3}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "EXE Fail 3", _
            .Type = "NPN Input, TTL Level", _
            .ValueHwVariable = "M823", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 6}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Input A 3", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3317", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 5}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Input B 3", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3318", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 4}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller) With { _
            .Name = "Ref. Mark 3", _
            .Type = "RS422, TTL", _
            .ValueHwVariable = "M3319", _
            .InvertSwVariable = Nothing, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        Here.PlugCollection.Add(ptS.Name, ptS)


        ' The EXE 5 plug is built only for MGI and sits between EXE 3 and the 8 IN / 8 OUT plug.
        ' Its variables do not follow the EXE 1 to 3 scheme: the limits use P2015 to P2018, EXE
        ' Fail reads M826, and the counter inputs read M3617 to M3619.
        If swapp = Vallerix.Services.AppTypes.MGI Then
            ' The initializers in this block use implicit line continuation instead of a trailing
            ' underscore. Visual Basic reads both forms the same way.
            ptS = New Plug With {
                 .Name = "EXE 5",
                 .Key = "E5",
                 .PinsCollection = New Pins
             }
            aPin = New Pin With { _
                .Number = 10}
            aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
            ' Here the invert variable is the value variable plus 1 rather than plus 4. P2015
            ' inverts with P2016, and the LimitP below reads P2017 and inverts with P2018.
            iTem = New Input(controller) With {
                .Name = "Readhead Limit 5",
                .Type = "NPN Input, TTL Level",
                .ValueHwVariable = "P2015",
                .InvertSwVariable = "P2016",
                .Pin = aPin.Number,
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
            aPin.Item = iTem
            ptS.PinsCollection.Add(aPin.Number, aPin)
            aPin = New Pin With { _
                .Number = 11}
            aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
            iTem = New Input(controller) With {
                .Name = "Readhead LimitP 5",
                .Type = "NPN Input, TTL Level",
                .ValueHwVariable = "P2017",
                .InvertSwVariable = "P2018",
                .Pin = aPin.Number,
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
            aPin.Item = iTem
            ptS.PinsCollection.Add(aPin.Number, aPin)
            aPin = New Pin With { _
                .Number = 3}
            aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
            ' EXE Fail 5 reads M826 and the counters below read M3617 to M3619, so the EXE 5
            ' variables carry the digit 6 where EXE 1 to 3 carry their channel number.
            iTem = New Input(controller) With {
                .Name = "EXE Fail 5",
                .Type = "NPN Input, TTL Level",
                .ValueHwVariable = "M826",
                .InvertSwVariable = Nothing,
                .Pin = aPin.Number,
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
            aPin.Item = iTem
            ptS.PinsCollection.Add(aPin.Number, aPin)
            aPin = New Pin With { _
                .Number = 6}
            aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
            ' Input A 5 to Ref. Mark 5 keep the EXE pin layout of 6, 5 and 4, even though their
            ' variables use the digit 6.
            iTem = New Input(controller) With {
                .Name = "Input A 5",
                .Type = "RS422, TTL",
                .ValueHwVariable = "M3617",
                .InvertSwVariable = Nothing,
                .Pin = aPin.Number,
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
            aPin.Item = iTem
            ptS.PinsCollection.Add(aPin.Number, aPin)
            aPin = New Pin With { _
                .Number = 5}
            aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
            iTem = New Input(controller) With {
                .Name = "Input B 5",
                .Type = "RS422, TTL",
                .ValueHwVariable = "M3618",
                .InvertSwVariable = Nothing,
                .Pin = aPin.Number,
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
            aPin.Item = iTem
            ptS.PinsCollection.Add(aPin.Number, aPin)
            aPin = New Pin With { _
                .Number = 4}
            aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
            iTem = New Input(controller) With {
                .Name = "Ref. Mark 5",
                .Type = "RS422, TTL",
                .ValueHwVariable = "M3619",
                .InvertSwVariable = Nothing,
                .Pin = aPin.Number,
                .Plug = ptS.Name}
            iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
            aPin.Item = iTem
            ptS.PinsCollection.Add(aPin.Number, aPin)
            ' This Add sits inside the If, so the result holds nine plugs under MGI and eight for
            ' every other application type.
            Here.PlugCollection.Add(ptS.Name, ptS)
        End If


        ' Every item on this plug uses EwHigh, unlike the outputs on the Machine Interface and
        ' Joystick plugs, which use EwLow. Names stay "In n" and "Out n", and MGI only adds an
        ' alias. The inputs read M138 to M145 on pins 1, 2, 4, 5, 7, 8, 10 and 11. The outputs
        ' read M130 to M137 on pins 14, 15, 16, 17, 18, 20, 21 and 23.
        ptS = New Plug With { _
            .Name = "8 IN / 8 OUT", _
            .Key = "8IO", _
            .PinsCollection = New Pins _
        }
        ' Input pins skip every third number, so In n sits on pin n + (n - 1) \ 2 with integer
        ' division. In 5 gives 5 + 2 = 7, and In 8 gives 8 + 3 = 11. The value variable is M(137 +
        ' n), so In 5 reads M142.
        aPin = New Pin With { _
            .Number = 1}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 1"
            ' Under MGI, In 1 to In 8 and Out 1 to Out 4 each get a descriptive alias, and their
            ' invert variable is cleared.
            If swapp = Vallerix.Services.AppTypes.MGI Then
                ' The MGI aliases pair up by door. In 1 and In 2 are Door(1) closed and open, In 3
                ' and In 4 are the same for Door(2), and Out 1 and Out 2 are the matching Door(1)
                ' cmd and Door(2) cmd.
                .NameAlias = "Door(1) closed"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M138"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 2}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 2"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Door(1) open"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M139"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 4}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 3"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Door(2) closed"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M140"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 5}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 4"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Door(2) open"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M141"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 7}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 5"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                ' From In 5 on, the aliases no longer pair up: In 5 to In 8 become Key switch, Air
                ' sensor Clamp, Doors error and Radiation.
                .NameAlias = "Key switch"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M142"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 8}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 6"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Air sensor Clamp"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M143"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 10}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 7"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Doors error"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M144"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 11}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Input(controller)
        With iTem
            .Name = "In 8"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Radiation"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M145"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 14}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' Out n reads M(129 + n), so Out 3 on pin 16 reads M132, eight below In 3's M140. The
        ' outputs use the same With pattern as the inputs, including the MGI clearing of
        ' InvertSwVariable.
        iTem = New Output(controller)
        With iTem
            .Name = "Out 1"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Door(1) cmd"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M130"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 15}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller)
        With iTem
            .Name = "Out 2"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Door(2) cmd"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M131"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 16}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller)
        With iTem
            .Name = "Out 3"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "FW running"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M132"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 17}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller)
        With iTem
            .Name = "Out 4"
            If swapp = Vallerix.Services.AppTypes.MGI Then
                .NameAlias = "Cabin light"
                .InvertSwVariable = Nothing
            End If
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M133"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 18}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller)
        With iTem
            .Name = "Out 5"
            ' Out 5 to Out 8 get no alias under MGI; only their invert variable is cleared.
            If swapp = Vallerix.Services.AppTypes.MGI Then .InvertSwVariable = Nothing
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M134"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 20}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller)
        With iTem
            .Name = "Out 6"
            If swapp = Vallerix.Services.AppTypes.MGI Then .InvertSwVariable = Nothing
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M135"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 21}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller)
        With iTem
            .Name = "Out 7"
            If swapp = Vallerix.Services.AppTypes.MGI Then .InvertSwVariable = Nothing
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M136"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 23}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller)
        With iTem
            .Name = "Out 8"
            If swapp = Vallerix.Services.AppTypes.MGI Then .InvertSwVariable = Nothing
            .Type = "PNP Input, 24VDC"
            .ValueHwVariable = "M137"
            .ValueHwLowLevel = EwHigh
            .Pin = aPin.Number
            .Plug = ptS.Name
            .Key = ItemBase.GetKey(ptS.Key, aPin.Number, .Name)
        End With
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        ' Adds 8 IN / 8 OUT with 16 pins, eight Inputs followed by eight Outputs, each with its In
        ' n or Out n name in the key.
        Here.PlugCollection.Add(ptS.Name, ptS)


        ' Items on this plug have no Type. Most carry a software value variable in ValueSwVariable
        ' next to the hardware one; READ and SYNC have none.
        ptS = New Plug With { _
            .Name = "PICS", _
            .Key = "", _
            .PinsCollection = New Pins _
        }
        ' PICS pins are added as 1, 2, 4, 6, 7, 8 and 9, and last 5 for SYNC. That makes eight
        ' pins with no pin 3, with the seven outputs first and the one input last.
        aPin = New Pin With { _
            .Number = 1}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' The outputs EMERG, PPOFF, ERROR, HALT, PDAMP and LED OFF each pair a hardware variable
        ' with a software variable. EMERG pairs M988 with M996, and LED OFF pairs M991 with P297.
        iTem = New Output(controller) With { _
            .Name = "EMERG", _
            .Type = Nothing, _
            .ValueHwVariable = "M988", _
            .ValueSwVariable = "M996", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 2}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' EMERG, PPOFF, ERROR and HALT each place the software variable 8 above the hardware one,
        ' so PPOFF pairs M984 with M992 and HALT pairs M986 with M994. PDAMP (M985 with M915) and
        ' LED OFF do not follow that step.
        iTem = New Output(controller) With { _
            .Name = "PPOFF", _
            .Type = Nothing, _
            .ValueHwVariable = "M984", _
            .ValueSwVariable = "M992", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 4}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller) With { _
            .Name = "ERROR", _
            .Type = Nothing, _
            .ValueHwVariable = "M987", _
            .ValueSwVariable = "M995", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 6}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller) With { _
            .Name = "HALT", _
            .Type = Nothing, _
            .ValueHwVariable = "M986", _
            .ValueSwVariable = "M994", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 7}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        iTem = New Output(controller) With { _
            .Name = "PDAMP", _
            .Type = Nothing, _
            .ValueHwVariable = "M985", _
            .ValueSwVariable = "M915", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 8}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' LED OFF is the only PICS item whose software variable is a P variable, P297. The others
        ' that have one use M variables.
        iTem = New Output(controller) With { _
            .Name = "LED OFF", _
            .Type = Nothing, _
            .ValueHwVariable = "M991", _
            .ValueSwVariable = "P297", _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 9}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' READ sets no software value variable, only the hardware one, M997.
        iTem = New Output(controller) With { _
            .Name = "READ", _
            .Type = Nothing, _
            .ValueHwVariable = "M997", _
            .ValueSwVariable = Nothing, _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwLow, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        aPin = New Pin With { _
            .Number = 5}
        aPin.Key = Pin.GetKey(ptS.Key, aPin.Number)
        ' SYNC is the only input on this plug and the only item here that uses EwHigh.
        iTem = New Input(controller) With { _
            .Name = "SYNC", _
            .Type = Nothing, _
            .ValueHwVariable = "M311", _
            .ValueSwVariable = Nothing, _
            .InvertSwVariable = Nothing, _
            .ValueHwLowLevel = EwHigh, _
            .Pin = aPin.Number, _
            .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)
        aPin.Item = iTem
        ptS.PinsCollection.Add(aPin.Number, aPin)
        Here.PlugCollection.Add(ptS.Name, ptS)


        ' ptS and aPin still refer to the PICS plug and its last pin (SYNC, number 5). This item's
        ' Plug is therefore "PICS", and its key is built from the PICS plug key and pin 5, while
        ' its own Pin is 0.
        iTem = New Input(controller) With {
         .Name = "BASE Relais",
         .Type = "Internal signal",
         .ValueHwVariable = "M1042",
         .InvertSwVariable = Nothing,
         .ValueHwLowLevel = EwLow,
         .Pin = 0,
         .Plug = ptS.Name}
        iTem.Key = ItemBase.GetKey(ptS.Key, aPin.Number, iTem.Name)

        ' Here now holds the plugs in the order they were added: Optional X51, Machine Interface,
        ' Joystick, EXE 1 to 3, EXE 5 for MGI only, 8 IN / 8 OUT and PICS.
        Return Here
    End Function

End Class

End Namespace
