/*
 * Redefines the SQL Server view TestSummariesView with hand-written SQL. Up and Down each replace
 * the whole view text through ALTER VIEW, so each must be a complete definition and the view must
 * already exist when either runs. The two bodies are identical except for the final condition on
 * measurement mode. Up also excludes mode 4, as well as mode 0, unless the channel is XTX, YTY or
 * ZTZ. Each row of the view pairs one test document with details from its method, axis, trigger
 * settings, target template, machine and channel.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System.Data.Entity.Migrations;
    
    public partial class Migraiton_XM60ChannelFix : DbMigration
    {
        /// <summary>
        /// The view is built in three layers. The innermost DISTINCT query q keeps, per test
        /// method, only rows whose document StartDate equals the latest StartDate among that
        /// method's documents that do not carry a system DELETED tag. The middle layer joins q back
        /// to TestDocuments on method, machine and start date to recover each document Id. The
        /// outer select renames TestDocumentId to Id and projects the summary columns. NumberOfRuns
        /// is carried through the middle layer but is not part of the outer column list in this
        /// body.
        /// </summary>
        public override void Up()
        {
            // The NOT IN subquery drops a candidate document when it has a tag with UserDefined =
            // 0 whose name, after UPPER, is DELETED, so any letter case counts. Example: a method
            // has documents starting at T1 and a later T2. If T2 has such a tag, MAX returns T1
            // and only T1 rows survive. All joins are inner joins, so a document with no channel
            // link, or with a missing machine, axis, trigger or template row, yields nothing. The
            // last condition keeps a row if MeasurementMode is neither 0 nor 4, or if the channel
            // is XTX, YTY or ZTZ. Mode 4 on XTX stays, but mode 4 on any other channel is dropped.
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
                            AND (tm.MeasurementMode NOT IN (0,4)
							OR ci.ChannelName IN ('XTX', 'YTY', 'ZTZ'))
                            ) q,
                    dbo.TestDocuments td3
                    WHERE td3.TestMethod_Id = q.TestMethodId
                    AND td3.MachineDefinition_Id = q.MachineId
                    AND td3.StartDate = q.StartDate
                    ) w;");
        }
        
        /// <summary>
        /// Restores the earlier filter, under which only MeasurementMode 0 depends on the channel
        /// name. After rolling back, mode 4 rows reappear on every channel, while mode 0 rows are
        /// still limited to XTX, YTY and ZTZ. All other parts of the statement match Up, so the
        /// column list and the three-layer structure stay the same.
        /// </summary>
        public override void Down()
        {
            // The condition != 0 here, in place of NOT IN (0,4) in Up, is the only textual
            // difference between the two bodies. If either body is edited, the other must be kept
            // identical apart from this condition, or Down will not undo exactly what Up changed.
            // ALTER VIEW replaces the entire definition, so no part of Up's text remains after
            // this runs.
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
    }
}
