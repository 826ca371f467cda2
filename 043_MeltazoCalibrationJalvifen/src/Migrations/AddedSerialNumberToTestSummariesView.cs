/*
 * Redefines TestSummariesView so that each summary row also carries the serial number of the
 * machine the test ran on, and Down puts back the earlier definition without it. Both methods
 * issue a full ALTER VIEW, so each view text must list every column the view should have
 * afterwards, not just the change. Up reads dbo.MachineDefinitions.SerialNumber, so the column
 * added by SerialNumberAddedToMachineDefinition must already exist when Up runs.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System.Data.Entity.Migrations;
    
    public partial class AddedSerialNumberToTestSummariesView : DbMigration
    {
        /// <summary>
        /// SerialNumber is added in two places. The inner query q selects m.SerialNumber from the
        /// joined MachineDefinitions row, and the outer select passes it on as q.SerialNumber. If q
        /// does not select it, the outer reference cannot resolve and the ALTER fails. If only the
        /// outer line is missing, the view simply lacks the column.
        /// </summary>
        public override void Up()
        {
            // The inner query q joins each test document to its test method, axis definition,
            // trigger settings, target template, machine and channels, giving one row per document
            // and channel, and DISTINCT collapses identical rows. The correlated MAX keeps only
            // documents whose StartDate equals the latest StartDate among documents of the same
            // test method, so a method run at 09:00 and 10:00 keeps only the 10:00 rows. The join
            // back to TestDocuments td3 on test method, machine and start date recovers the
            // document Id for every document that shares those three values.
            Sql(@"ALTER VIEW TestSummariesView AS
                    SELECT 
                        td3.Id AS TestDocumentId, 
                        q.MeasurementMode AS MeasurementMode,
                        q.IsBidirectional AS IsBidirectional,
                        q.TargetSequenceKind AS TargetSequenceKind, 
                        q.AxisName AS AxisName, 
                        q.TriggerMode AS TriggerMode, 
                        q.FirstTarget AS FirstTarget,
                        q.LastTarget AS LastTarget,
                        q.Interval AS Interval, 
                        q.MachineName AS MachineName,
                        q.SerialNumber AS SerialNumber,
                        q.ChannelName AS ChannelName,
                        q.StartDate AS StartDate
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
                        AND td.StartDate = (SELECT MAX(StartDate)
                                            FROM dbo.TestDocuments td2, dbo.TestMethods tm2, dbo.MachineDefinitions m2
                                            WHERE td2.TestMethod_Id = tm.Id
                                            AND td2.MachineDefinition_Id = m2.Id)) q,
                    dbo.TestDocuments td3
                    WHERE td3.TestMethod_Id = q.TestMethodId
                    AND td3.MachineDefinition_Id = q.MachineId
                    AND td3.StartDate = q.StartDate;");
        }
        
        /// <summary>
        /// Restores the view as it was before Up: the same query with m.SerialNumber removed from q
        /// and from the outer column list. The MachineDefinitions.SerialNumber column stays in
        /// place; only the view stops exposing it.
        /// </summary>
        public override void Down()
        {
            // Apart from the two SerialNumber lines, this text matches the one in Up. Any other
            // change made to the view in Up has to be mirrored here for Down to restore the same
            // shape.
            Sql(@"ALTER VIEW TestSummariesView AS
                    SELECT 
                        td3.Id AS TestDocumentId, 
                        q.MeasurementMode AS MeasurementMode,
                        q.IsBidirectional AS IsBidirectional,
                        q.TargetSequenceKind AS TargetSequenceKind, 
                        q.AxisName AS AxisName, 
                        q.TriggerMode AS TriggerMode, 
                        q.FirstTarget AS FirstTarget,
                        q.LastTarget AS LastTarget,
                        q.Interval AS Interval, 
                        q.MachineName AS MachineName,
                        q.ChannelName AS ChannelName,
                        q.StartDate AS StartDate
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
                        AND td.StartDate = (SELECT MAX(StartDate)
                                            FROM dbo.TestDocuments td2, dbo.TestMethods tm2, dbo.MachineDefinitions m2
                                            WHERE td2.TestMethod_Id = tm.Id
                                            AND td2.MachineDefinition_Id = m2.Id)) q,
                    dbo.TestDocuments td3
                    WHERE td3.TestMethod_Id = q.TestMethodId
                    AND td3.MachineDefinition_Id = q.MachineId
                    AND td3.StartDate = q.StartDate;");
        }
    }
}
