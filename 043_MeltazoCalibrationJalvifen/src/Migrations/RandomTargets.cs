namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.CodeDom.Compiler;
    using System.Data.Entity.Migrations;
    using System.Data.Entity.Migrations.Infrastructure;
    using System.Resources;

    [GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")]
    public sealed class RandomTargets : DbMigration, IMigrationMetadata
    {
        private readonly ResourceManager Resources = new ResourceManager(typeof(RandomTargets));

        string IMigrationMetadata.Id
        {
            get { return "201605191120214_RandomTargets"; }
        }

        string IMigrationMetadata.Source
        {
            get { return null; }
        }

        string IMigrationMetadata.Target
        {
            get { return Resources.GetString("Target"); }
        }

        public override void Up()
        {
            AddColumn("dbo.TestMethods", "RandomTargets", c => c.Boolean(nullable: false));
            #region View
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
                        StartDate AS StartDate,
                        RandomTargets As RandomTargets
                    FROM 
                    (SELECT td3.Id AS TestDocumentId, q.MeasurementMode, q.IsBidirectional, q.IsMaterialTemperatureFixed, q.FixedMaterialTemperature, q.TargetSequenceKind, q.AxisName, q.TriggerMode, q.FirstTarget, q.LastTarget, q.Interval, q.MachineName, q.SerialNumber, q.TestMethodId, q.MachineId,
                        q.StartDate, q.AxisDefinitionId, q.TriggerSettingsId, q.NumberOfRuns, q.TargetTemplateId, q.ChannelName, q.RandomTargets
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
                            tm.RandomTargets AS RandomTargets,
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
            #endregion
        }
        
        public override void Down()
        {
            DropColumn("dbo.TestMethods", "RandomTargets");
            #region View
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
            #endregion
        }
    }
}
