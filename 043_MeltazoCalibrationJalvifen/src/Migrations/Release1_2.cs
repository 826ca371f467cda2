/*
 * Adds a user-defined flag to tags and a fixed material temperature setting to test methods. It
 * then rebuilds TestSummariesView to expose the temperature settings and to ignore documents that
 * carry a non-user-defined DELETED tag. Up must run its steps in the written order: the new
 * test-method columns start nullable, are filled for every existing row, and only then are made
 * NOT NULL. The view is altered last because it reads all three new columns. Down reverses this,
 * resetting the view before dropping the columns it would otherwise reference.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.Data.Entity.Migrations;
    
    public partial class Release1_2 : DbMigration
    {
        /// <summary>
        /// After Up, every existing tag has UserDefined = 0, and every existing test method has
        /// IsMaterialTemperatureFixed = 0 and FixedMaterialTemperature = 24.0. As a result, the
        /// view's tag filter treats all tags that existed before this migration as
        /// non-user-defined.
        /// </summary>
        public override void Up()
        {
            // The non-null default lets the column be added to a table that already holds rows.
            // Each existing tag receives false, which is the value the view's DELETED filter later
            // requires.
            AddColumn("dbo.Tags", "UserDefined", c => c.Boolean(nullable: false, defaultValue: false));
            // Created nullable so the column can be added to a populated table without a default;
            // the two updates below supply values before the constraint is tightened.
            AddColumn("dbo.TestMethods", "IsMaterialTemperatureFixed", c => c.Boolean(nullable: true));
            AddColumn("dbo.TestMethods", "FixedMaterialTemperature", c => c.Double(nullable: true));
            // Neither update has a WHERE clause, so each overwrites every existing row. Without
            // them, the AlterColumn calls below would meet the NULLs left in existing rows when
            // making the columns NOT NULL.
            Sql("Update dbo.TestMethods set IsMaterialTemperatureFixed = 0");
            Sql("Update dbo.TestMethods set FixedMaterialTemperature = 24.0");
            // Now that no row holds NULL, both columns become NOT NULL. No default is set here, so
            // rows inserted after this point must supply both values.
            AlterColumn("dbo.TestMethods", "IsMaterialTemperatureFixed", c => c.Boolean(nullable: false));
            AlterColumn("dbo.TestMethods", "FixedMaterialTemperature", c => c.Double(nullable: false));
            // The view has three nested levels. q finds the rows, the middle select w joins q back
            // to TestDocuments td3 to pick up document Ids, and the outer select renames
            // TestDocumentId to Id and fixes the column order. Inside the MAX subquery, a document
            // is skipped if it has a tag named DELETED in any letter case with UserDefined = 0. So
            // a method whose newest run has such a tag falls back to its previous run's StartDate,
            // while a user-defined tag with that name hides nothing. The last condition keeps rows
            // where MeasurementMode is nonzero, or where the channel name is XTX, YTY or ZTZ.
            Sql(@"ALTER VIEW TestSummariesView AS
                    SELECT 
                        TestDocumentId AS Id, 
                        MeasurementMode AS MeasurementMode,
                        IsBidirectional AS IsBidirectional,
                        IsMaterialTemperatureFixed AS IsMaterialTemperatureFixed,
                        FixedMaterialTemperature AS FixedMaterialTemperature,
                        TargetSequenceKind AS TargetSequenceKind, 
                        AxisName AS AxisName, 
                        TriggerMode AS TriggerMode, 
                        FirstTarget AS FirstTarget,
                        LastTarget AS LastTarget,
                        Interval AS Interval, 
                        MachineName AS MachineName,
                        SerialNumber AS SerialNumber,
                        ChannelName AS ChannelName,
                        StartDate AS StartDate
                    FROM 
                    (SELECT td3.Id AS TestDocumentId, q.MeasurementMode, q.IsBidirectional, q.IsMaterialTemperatureFixed, q.FixedMaterialTemperature, q.TargetSequenceKind, q.AxisName, q.TriggerMode, q.FirstTarget, q.LastTarget, q.Interval, q.MachineName, q.SerialNumber, q.TestMethodId, q.MachineId,
                        q.StartDate, q.AxisDefinitionId, q.TriggerSettingsId, q.NumberOfRuns, q.TargetTemplateId, q.ChannelName
                        FROM
                            (SELECT DISTINCT
                            tm.MeasurementMode AS MeasurementMode,
                            tm.IsBidirectional AS IsBidirectional,
                            tm.IsMaterialTemperatureFixed AS IsMaterialTemperatureFixed,
                            tm.FixedMaterialTemperature AS FixedMaterialTemperature,
                            tm.TargetSequenceKind AS TargetSequenceKind, 
                            a.AxisName AS AxisName, 
                            tr.TriggerMode AS TriggerMode, 
                            tt.FirstTarget AS FirstTarget,
                            tt.LastTarget AS LastTarget,
                            tt.TargetInterval AS Interval, 
                            m.MachineName AS MachineName,
                            m.SerialNumber AS SerialNumber,
                            td.TestMethod_Id AS TestMethodId,
                            td.MachineDefinition_Id AS MachineId,
                            td.StartDate AS StartDate,
                            tm.AxisDefinition_Id AS AxisDefinitionId,
                            tm.TriggerSettings_Id AS TriggerSettingsId,
                            tm.NumberOfRuns AS NumberOfRuns,
                            tm.TargetTemplate_Id AS TargetTemplateId,
                            ci.ChannelName AS ChannelName
                            FROM dbo.TestDocuments td, dbo.TestMethods tm, dbo.TargetTemplates tt, dbo.TriggerSettings tr, dbo.AxisDefinitions a, dbo.MachineDefinitions m, dbo.ChannelTestDocuments ctd, dbo.ChannelInformation ci
                            WHERE td.TestMethod_Id = tm.Id
                            AND td.Id = ctd.TestDocument_Id
                            AND ctd.Channel_Id = ci.Id
                            AND td.MachineDefinition_Id = m.Id
                            AND tm.AxisDefinition_Id = a.Id
                            AND tm.TriggerSettings_Id = tr.Id
                            AND tm.TargetTemplate_Id = tt.Id
                            AND td.StartDate = (
                                                SELECT MAX(StartDate)
                                                FROM dbo.TestDocuments td2, dbo.TestMethods tm2, dbo.MachineDefinitions m2
                                                WHERE td2.TestMethod_Id = tm.Id
                                                AND td2.MachineDefinition_Id = m2.Id
                                                AND td2.ID NOT IN (
                                                                    SELECT tdt.TestDocument_Id
                                                                    FROM dbo.Tags tg, dbo.TestDocumentTags tdt
                                                                    WHERE tdt.TestDocument_Id = td2.Id
                                                                    AND tg.Id = tdt.Tag_Id
                                                                    AND tg.UserDefined = 0
                                                                    AND UPPER(tg.Name) = 'DELETED'
                                                                  )
                                               )
                            AND (tm.MeasurementMode != 0
							OR ci.ChannelName IN ('XTX', 'YTY', 'ZTZ'))
                            ) q,
                    dbo.TestDocuments td3
                    WHERE td3.TestMethod_Id = q.TestMethodId
                    AND td3.MachineDefinition_Id = q.MachineId
                    AND td3.StartDate = q.StartDate
                    ) w;");
        }
        
        /// <summary>
        /// Steps run in reverse of Up. The view is redefined first so it no longer references the
        /// columns that are dropped afterwards. The restored view still keeps the deleted-tag filter
        /// and the channel filter, without the UserDefined condition.
        /// </summary>
        public override void Down()
        {
            // The columns are dropped right after this step, so this view text must not name
            // IsMaterialTemperatureFixed, FixedMaterialTemperature or tg.UserDefined. Otherwise
            // the view would be left referencing columns that no longer exist.
            Sql(@"ALTER VIEW TestSummariesView AS
                    SELECT 
                        TestDocumentId AS Id, 
                        MeasurementMode AS MeasurementMode,
                        IsBidirectional AS IsBidirectional,
                        TargetSequenceKind AS TargetSequenceKind, 
                        AxisName AS AxisName, 
                        TriggerMode AS TriggerMode, 
                        FirstTarget AS FirstTarget,
                        LastTarget AS LastTarget,
                        Interval AS Interval, 
                        MachineName AS MachineName,
                        SerialNumber AS SerialNumber,
                        ChannelName AS ChannelName,
                        StartDate AS StartDate
                    FROM 
                    (SELECT td3.Id AS TestDocumentId, q.MeasurementMode, q.IsBidirectional, q.TargetSequenceKind, q.AxisName, q.TriggerMode, q.FirstTarget, q.LastTarget, q.Interval, q.MachineName, q.SerialNumber, q.TestMethodId, q.MachineId,
                        q.StartDate, q.AxisDefinitionId, q.TriggerSettingsId, q.NumberOfRuns, q.TargetTemplateId, q.ChannelName
                        FROM
                            (SELECT DISTINCT
                            tm.MeasurementMode AS MeasurementMode,
                            tm.IsBidirectional AS IsBidirectional,
                            tm.TargetSequenceKind AS TargetSequenceKind, 
                            a.AxisName AS AxisName, 
                            tr.TriggerMode AS TriggerMode, 
                            tt.FirstTarget AS FirstTarget,
                            tt.LastTarget AS LastTarget,
                            tt.TargetInterval AS Interval, 
                            m.MachineName AS MachineName,
                            m.SerialNumber AS SerialNumber,
                            td.TestMethod_Id AS TestMethodId,
                            td.MachineDefinition_Id AS MachineId,
                            td.StartDate AS StartDate,
                            tm.AxisDefinition_Id AS AxisDefinitionId,
                            tm.TriggerSettings_Id AS TriggerSettingsId,
                            tm.NumberOfRuns AS NumberOfRuns,
                            tm.TargetTemplate_Id AS TargetTemplateId,
                            ci.ChannelName AS ChannelName
                            FROM dbo.TestDocuments td, dbo.TestMethods tm, dbo.TargetTemplates tt, dbo.TriggerSettings tr, dbo.AxisDefinitions a, dbo.MachineDefinitions m, dbo.ChannelTestDocuments ctd, dbo.ChannelInformation ci
                            WHERE td.TestMethod_Id = tm.Id
                            AND td.Id = ctd.TestDocument_Id
                            AND ctd.Channel_Id = ci.Id
                            AND td.MachineDefinition_Id = m.Id
                            AND tm.AxisDefinition_Id = a.Id
                            AND tm.TriggerSettings_Id = tr.Id
                            AND tm.TargetTemplate_Id = tt.Id
                            AND td.StartDate = (
                                                SELECT MAX(StartDate)
                                                FROM dbo.TestDocuments td2, dbo.TestMethods tm2, dbo.MachineDefinitions m2
                                                WHERE td2.TestMethod_Id = tm.Id
                                                AND td2.MachineDefinition_Id = m2.Id
                                                AND td2.ID NOT IN (
                                                                    SELECT tdt.TestDocument_Id
                                                                    FROM dbo.Tags tg, dbo.TestDocumentTags tdt
                                                                    WHERE tdt.TestDocument_Id = td2.Id
                                                                    AND tg.Id = tdt.Tag_Id
                                                                    AND UPPER(tg.Name) = 'DELETED'
                                                                  )
                                               )
                            AND (tm.MeasurementMode != 0
							OR ci.ChannelName IN ('XTX', 'YTY', 'ZTZ'))
                            ) q,
                    dbo.TestDocuments td3
                    WHERE td3.TestMethod_Id = q.TestMethodId
                    AND td3.MachineDefinition_Id = q.MachineId
                    AND td3.StartDate = q.StartDate
                    ) w;");
            // Dropping these columns discards the temperature settings stored for each test
            // method. Running Up again restores them only as 0 and 24.0.
            DropColumn("dbo.TestMethods", "FixedMaterialTemperature");
            DropColumn("dbo.TestMethods", "IsMaterialTemperatureFixed");
            // Dropped last, after the view above has stopped filtering on tg.UserDefined. Any
            // stored distinction between user-defined and other tags is lost.
            DropColumn("dbo.Tags", "UserDefined");
        }
    }
}
