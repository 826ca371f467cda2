/*
 * Exposes the test method's NumberOfRuns as a column of TestSummariesView by rewriting the view
 * with ALTER VIEW. The middle query already carries NumberOfRuns up from q, so Up only adds it to
 * the outer projection, placed after TargetSequenceKind. Down rewrites the view without that
 * column. Both bodies use the same filter, which hides modes 0 and 4 unless the channel is XTX,
 * YTY or ZTZ, so rolling back changes only the column list. Each statement replaces the full view
 * text, so the view must exist beforehand.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System.Data.Entity.Migrations;
    
    public partial class NumberOfRunsToTestSummariesView : DbMigration
    {
        /// <summary>
        /// For each test method, the correlated MAX subquery finds the latest StartDate among
        /// documents of that method that have no system DELETED tag. Inner joins then require the
        /// document to have a method, machine, axis, trigger settings, target template and at least
        /// one channel link, so a document lacking any of these produces no row. DISTINCT in q
        /// collapses duplicate combinations before the join back to TestDocuments supplies the
        /// document Id.
        /// </summary>
        public override void Up()
        {
            // NumberOfRuns flows from tm.NumberOfRuns through q and the middle select into the
            // outer list. Trace: suppose a method with NumberOfRuns 5 and MeasurementMode 2 has a
            // latest document linked to channels XTX and YTY. q then holds two rows that differ
            // only by channel name. The join back to td3 gives each row that document's Id, so the
            // view shows two rows, both with NumberOfRuns 5. Any other document sharing the same
            // method, machine and StartDate would be matched by td3 as well and receive the same
            // channel rows.
            Sql(@"ALTER VIEW TestSummariesView AS
                    SELECT 
                        TestDocumentId AS Id, 
                        MeasurementMode AS MeasurementMode,
                        IsBidirectional AS IsBidirectional,
                        IsMaterialTemperatureFixed AS IsMaterialTemperatureFixed,
                        FixedMaterialTemperature AS FixedMaterialTemperature,
                        TargetSequenceKind AS TargetSequenceKind, 
                        NumberOfRuns AS NumberOfRuns,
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
        /// Returns the view to the shape without NumberOfRuns. The inner and middle queries are
        /// unchanged, so NumberOfRuns is still computed in the middle layer, but the outer query no
        /// longer selects it.
        /// </summary>
        public override void Down()
        {
            // The filter here matches Up, with NOT IN (0,4). Mode 0 or 4 rows stay visible only on
            // channel XTX, YTY or ZTZ, while every other mode passes on any channel. The DELETED
            // exclusion applies only to tags with UserDefined = 0, so a user-made tag named
            // Deleted does not hide a document.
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
    }
}
