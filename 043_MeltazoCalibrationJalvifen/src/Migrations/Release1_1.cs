/*
 * Reshapes the calibration schema in one pass: per-machine records become machine and axis
 * definitions, duplicate trigger settings and test methods are merged, and target lists are
 * reduced to first/last/interval templates. Up interleaves EF schema operations with raw SQL that
 * copies data through scratch columns and temporary tables, so each step depends on the ones
 * before it having filled or emptied something. New foreign keys and non-null constraints are
 * added only after the data they cover has been populated, and scratch structures are dropped once
 * read. Up ends by creating a summary view; Down drops it first and rebuilds the old machine table
 * from the definitions.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.Data.Entity.Migrations;
    
    public partial class Release1_1 : DbMigration
    {
        /// <summary>
        /// Runs as one ordered script; the old Machines table and TestDocuments.Machine_Id stay in
        /// place until the new definition rows and links have been copied from them.
        /// </summary>
        public override void Up()
        {
            // Non-null with a default, so every existing test method row receives the default
            // value rather than failing the constraint.
            AddColumn("dbo.TestMethods", "AveragingPeriod", c => c.Double(nullable: false, defaultValue: 0.4625));
            // Each new machine definition later takes the Id of the old machine row it was copied
            // from, so the old Machine_Id values in TestDocuments can be reused unchanged as
            // MachineDefinition_Id.
            CreateTable(
                "dbo.MachineDefinitions",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        MachineName = c.String(defaultValue: "_Unspecified"),
                    })
                .PrimaryKey(t => t.Id);
            
            // The axis insert further down supplies no Id, so it relies on the database default
            // that identity: true sets up for this Guid key; AxisName is not supplied either and
            // falls back to its default.
            CreateTable(
                "dbo.AxisDefinitions",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        AxisName = c.String(defaultValue: "X"),
                        Resolution = c.Double(nullable: false, defaultValue: 11.7),
                        MaterialExpansionCoefficient = c.Double(nullable: false, defaultValue: 0.001),
                        MachineDefinition_Id = c.Guid(),
                    })
                .PrimaryKey(t => t.Id)
                .ForeignKey("dbo.MachineDefinitions", t => t.MachineDefinition_Id)
                .Index(t => t.MachineDefinition_Id);
            
            // TargetResolution is filled from the axis resolution by a later update, and after the
            // template step it is moved onto TargetTemplates and dropped from here.
            AddColumn("dbo.TestMethods", "TargetResolution", c => c.Double(nullable: false, defaultValue: 0.001));
            // Left nullable and linked by index and foreign key straight away; the axis ids are
            // written into it further down.
            AddColumn("dbo.TestMethods", "AxisDefinition_Id", c => c.Guid());
            CreateIndex("dbo.TestMethods", "AxisDefinition_Id");
            AddForeignKey("dbo.TestMethods", "AxisDefinition_Id", "dbo.AxisDefinitions", "Id");
            // These four scratch columns are added through raw SQL, outside the migration's column
            // operations, to carry machine resolution and the old machine Id while rows are
            // copied; they are dropped again once the copying is done.
            Sql(@"ALTER TABLE [dbo].MachineDefinitions ADD Resolution float");
            Sql(@"ALTER TABLE [dbo].MachineDefinitions ADD MaterialExpansionCoefficient float");
            Sql(@"ALTER TABLE [dbo].MachineDefinitions ADD Machine_Id uniqueidentifier");
            Sql(@"ALTER TABLE [dbo].AxisDefinitions ADD Machine_Id uniqueidentifier");
            //Add MachineDefinition_Id column that is temporarily nullable so add-migration in future will not try to drop the column.
            //It is set to non-nullable at the end of the code below.
            AddColumn("dbo.TestDocuments", "MachineDefinition_Id", c => c.Guid());

            //Remove any TestMethods that don't have a TestDocument linked to it. This is done because more than one TestMethod could link to same machine
            //when the old code does the migration code below. After the migration they all point to the same machine and this is fine. But there could be
            //unused TestMethods that link to the same machine and so produce a constraint error when trying to migrate. Therefore don't migrate anything
            //that isn't being used. TestMethods and TargetTemplates will be migrated during the run of the program in this instance.
            Sql(@"Delete from [dbo].TestMethods Where Id NOT IN (Select TestMethod_Id from [dbo].TestDocuments)");

            //Create new Machine definitions from the machines that have testdocuments,testmethod links.
            Sql(@"select tm.Id as tmId, m.Id as mId into temp from [dbo].TestMethods tm inner join [dbo].TestDocuments td on td.TestMethod_Id = tm.Id inner join [dbo].Machines m On td.Machine_Id = m.Id group by tm.Id, m.Id");
            // One definition per old machine that some test document reaches through its test
            // method, keeping the same Id. The coefficient is the maximum over that machine's test
            // methods; for example, methods with 0.001 and 0.002 give 0.002.
            Sql(@"INSERT INTO [dbo].MachineDefinitions (Id, Machine_Id, MachineName, Resolution, MaterialExpansionCoefficient)  (select m.Id, m.Id, m.name, m.resolution, max(tm.MaterialExpansionCoefficient) From [dbo].TestMethods tm inner join [dbo].TestDocuments td on td.TestMethod_Id = tm.Id inner join [dbo].Machines m On td.Machine_Id = m.Id group by m.Id, m.Name, m.Resolution)");
            // Creates exactly one axis per machine definition and copies resolution and
            // coefficient onto it; Machine_Id is carried across so the temp mapping can find the
            // axis for each test method.
            Sql(@"INSERT INTO [dbo].AxisDefinitions (Resolution, MaterialExpansionCoefficient, MachineDefinition_Id, Machine_Id) ((select Resolution, MaterialExpansionCoefficient, Id, Machine_Id from [dbo].MachineDefinitions))");
            //@AxisDefinition_Id to TestMethods
            //@TargetResolution to TestMethods
            Sql(@"Update dbo.TestMethods set AxisDefinition_Id = (select ac.Id from [dbo].AxisDefinitions ac inner join temp on ac.Machine_Id = temp.mId where temp.tmId = dbo.TestMethods.Id)");
            // Uses the same temp join as the previous update, so a test method's TargetResolution
            // matches the resolution of the axis it was just linked to.
            Sql(@"Update dbo.TestMethods set TargetResolution = (select ac.Resolution from [dbo].AxisDefinitions ac inner join temp on ac.Machine_Id = temp.mId where temp.tmId = dbo.TestMethods.Id)");
            //@MachineDefinition_Id to TestDocuments
            Sql(@"Update dbo.TestDocuments set MachineDefinition_Id = Machine_Id where MachineDefinition_Id is null");
            //Go back and remove the nullable constraint - I don't think this can be done in the AddColumn statements as it affects System generated migration and drops column
            AlterColumn("dbo.TestDocuments", "MachineDefinition_Id", c => c.Guid(nullable: false));
            //Create links from TestMethod and TestDocuments to new Machine/Axis Definitions
            CreateIndex("dbo.TestDocuments", "MachineDefinition_Id");
            // Added only after every document's MachineDefinition_Id has been copied from an
            // existing machine Id that now also exists as a definition.
            AddForeignKey("dbo.TestDocuments", "MachineDefinition_Id", "dbo.MachineDefinitions", "Id");
            //Remove duplicated trigger settings on testMethods and fix FKs

            Sql(@"select TriggerMode, TriggerDwell, TriggerStability, TriggerWidth, MIN(Id) as Id into tempTriggers from [dbo].TriggerSettings group by TriggerMode, TriggerDwell, TriggerStability, TriggerWidth");
            // Snapshots each test method with its trigger values so methods can be matched to the
            // surviving settings row once duplicates are collapsed.
            Sql(@"select tm.Id as tmId, ts.Id as tsId, ts.TriggerDwell, ts.TriggerMode, ts.TriggerStability, ts.TriggerWidth into tempTestMethodTrigger from [dbo].TestMethods tm inner join [dbo].TriggerSettings ts on tm.TriggerSettings_Id = ts.Id");
            // Points every test method at the lowest Id among settings rows with identical mode,
            // dwell, stability and width. For example, if rows A and B hold the same four values
            // and A has the lower Id, methods that used B now use A.
            Sql(@"Update [dbo].TestMethods set TriggerSettings_Id = (select tt.Id from [dbo].tempTriggers tt inner join [dbo].tempTestMethodTrigger tmt on tt.TriggerMode = tmt.TriggerMode and tt.TriggerDwell = tmt.TriggerDwell and tt.TriggerStability = tmt.TriggerStability and tt.TriggerWidth = tmt.TriggerWidth where tmt.tmId = [dbo].TestMethods.Id)");
            // Settings rows that lost all their references in the previous update are removed,
            // leaving one row per distinct combination of values.
            Sql(@"Delete from [dbo].TriggerSettings where Id not in (select TriggerSettings_Id from [dbo].TestMethods)");
            Sql(@"Drop table [dbo].tempTriggers");
            Sql(@"Drop table [dbo].tempTestMethodTrigger");
            //Remove duplicated TestMethods as a result of the trigger setting changes
            Sql(@"select MIN(Id) as Id, NumberOfRuns, IsBidirectional, Overrun, TargetSequenceKind, MaterialExpansionCoefficient, TriggerSettings_Id, AveragingPeriod, TargetResolution, AxisDefinition_Id into tempTestMethods from [dbo].TestMethods group by NumberOfRuns, IsBidirectional, Overrun, TargetSequenceKind, MaterialExpansionCoefficient, TriggerSettings_Id, AveragingPeriod, TargetResolution, AxisDefinition_Id");
            // Captured after trigger settings were merged, so methods that differed only by which
            // duplicate settings row they used now share every grouping column.
            Sql(@"select tm.Id as tmId, td.Id as tdId, tm.NumberOfRuns, tm.IsBidirectional, tm.Overrun, tm.TargetSequenceKind, tm.MaterialExpansionCoefficient, tm.TriggerSettings_Id, tm.AveragingPeriod, tm.TargetResolution, tm.AxisDefinition_Id into tempTestMethodTestDoc from [dbo].TestMethods tm inner join [dbo].TestDocuments td on tm.Id = td.TestMethod_Id");
            //Joined on more separate criteria so that test doc table linked to correct testmethod
            Sql(@"Update [dbo].TestDocuments set TestMethod_Id = (select ttm.Id from [dbo].tempTestMethods ttm inner join [dbo].tempTestMethodTestDoc ttmtd on ttm.NumberOfRuns = ttmtd.NumberOfRuns and ttm.IsBidirectional = ttmtd.IsBidirectional and ttm.Overrun = ttmtd.Overrun and ttm.TargetSequenceKind = ttmtd.TargetSequenceKind and ttm.MaterialExpansionCoefficient = ttmtd.MaterialExpansionCoefficient and ttm.TriggerSettings_Id = ttmtd.TriggerSettings_Id and ttm.AveragingPeriod = ttmtd.AveragingPeriod and ttm.TargetResolution = ttmtd.TargetResolution and ttm.AxisDefinition_Id = ttmtd.AxisDefinition_Id  where ttmtd.tdId = [dbo].TestDocuments.Id)");
            // After each document points at the lowest-Id method of its group, the other members
            // of the group are unreferenced, and this removes them.
            Sql(@"Delete from [dbo].TestMethods Where Id NOT IN (Select TestMethod_Id from [dbo].TestDocuments)");
            Sql(@"Drop table [dbo].tempTestMethods");
            Sql(@"Drop table [dbo].tempTestMethodTestDoc");

            // The scratch columns can only go here, after the axis insert and the test method
            // updates have read them.
            Sql(@"ALTER TABLE [dbo].MachineDefinitions DROP COLUMN Resolution");
            Sql(@"ALTER TABLE [dbo].MachineDefinitions DROP COLUMN MaterialExpansionCoefficient");
            Sql(@"ALTER TABLE [dbo].MachineDefinitions DROP COLUMN Machine_Id");
            Sql(@"ALTER TABLE [dbo].AxisDefinitions DROP COLUMN Machine_Id");

            //Remove uneeded temp table
            Sql(@"Drop Table [dbo].temp");

            // Dropped only after MachineDefinition_Id was copied from this column; the foreign key
            // and index have to go before the column itself.
            DropForeignKey("dbo.TestDocuments", "Machine_Id", "dbo.Machines");
            DropIndex("dbo.TestDocuments", new[] { "Machine_Id" });
            DropColumn("dbo.TestDocuments", "Machine_Id");

            //Removing unused Machines tables
            DropTable("dbo.Machines");

            // Plain schema additions; no data is copied into TriggerPeriod or MeasurementMode
            // here.
            AddColumn("dbo.TriggerSettings", "TriggerPeriod", c => c.Double(nullable: false));
            AddColumn("dbo.TestMethods", "MeasurementMode", c => c.Int(nullable: false));

            //Time for the TargetTemplate changes
            CreateTable(
                "dbo.TargetTemplates",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        FirstTarget = c.Double(nullable: false),
                        LastTarget = c.Double(nullable: false),
                        TargetInterval = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            // Temporary link from each template back to the test method it was built for, so the
            // generated template Id can be found again; dropped once the mapping is done.
            AddColumn("dbo.TargetTemplates", "TestMethod_Id", c => c.Guid());
            // Nullable until every test method has been given its template Id, then made non-null
            // further down.
            AddColumn("dbo.TestMethods", "TargetTemplate_Id", c => c.Guid());

            // Work table holding one row per test method with the values needed to compute its
            // template.
            Sql(@"CREATE TABLE dbo.tempTemplate
            (
              TestMethodId uniqueidentifier,
              TemplateId uniqueidentifier,
              FirstTarget float,
              LastTarget float,
              NumberOfTargets int,
              Interval float
            );");

            // Copy of the nominal targets, keyed by test method and order, read by the template
            // calculations below.
            Sql(@"
            CREATE TABLE dbo.tempTargets
            (
              TestMethodID uniqueidentifier,
              Value float,
              TargetOrder int
            );");

            //Populate Temp Targets
            Sql(@"INSERT INTO dbo.tempTargets (TestMethodID, Value, TargetOrder) SELECT TestMethod_Id, Value, [Order] FROM dbo.NominalTargets ORDER BY [Order] ASC;");
            // Starts one template row per test method that has a target at order 0, with that
            // target's value as FirstTarget.
            Sql(@"INSERT INTO dbo.tempTemplate (TestMethodId, FirstTarget) SELECT TestMethodID, Value FROM dbo.tempTargets WHERE [TargetOrder] = 0;");
            // LastTarget is the value at the highest order for the same test method; for targets
            // at orders 0, 1 and 2 it is the order-2 value.
            Sql(@"UPDATE dbo.tempTemplate SET LastTarget = (SELECT Value FROM dbo.tempTargets WHERE dbo.tempTargets.TestMethodID = dbo.tempTemplate.TestMethodId AND dbo.tempTargets.TargetOrder = 
                (SELECT MAX(TargetOrder) FROM dbo.tempTargets WHERE dbo.tempTargets.TestMethodID = dbo.tempTemplate.TestMethodId));");
            // Counts all targets of the test method, and the count is used only for the interval.
            Sql(@"UPDATE dbo.tempTemplate SET NumberOfTargets = (SELECT COUNT(*) FROM dbo.tempTargets WHERE dbo.tempTemplate.TestMethodId = dbo.tempTargets.TestMethodID);");
            // Evenly spaced targets give the step between neighbours: first 0, last 100 and 11
            // targets give 100 / (11 - 1) = 10. Equal first and last, or a single target, gives 0,
            // which also avoids dividing by zero.
            Sql(@"UPDATE dbo.tempTemplate SET Interval = (SELECT CASE WHEN FirstTarget = LastTarget THEN 0 
                ELSE CASE WHEN NumberOfTargets > 1 THEN (LastTarget - FirstTarget) / (NumberOfTargets - 1) ELSE 0 END END);");
            // Template Ids come from the table's identity default; TestMethod_Id is written so the
            // next update can read back the Id generated for each test method.
            Sql(@"INSERT INTO dbo.TargetTemplates (FirstTarget, LastTarget, TargetInterval, TestMethod_Id) 
                  SELECT FirstTarget, LastTarget, Interval, TestMethodId FROM dbo.tempTemplate;");
            // Each template was created for exactly one test method, so this subquery returns one
            // generated Id per work row.
            Sql(@"UPDATE dbo.tempTemplate SET TemplateId = 
                    (SELECT tt.Id
                     FROM dbo.TargetTemplates tt
                     WHERE dbo.tempTemplate.TestMethodId = tt.TestMethod_Id);");
            // Copies the generated template Id onto the test method it was built for; the column
            // must be filled before it is made non-null.
            Sql(@"UPDATE dbo.TestMethods
                  SET TargetTemplate_Id = 
                    (SELECT TemplateID 
                     FROM dbo.tempTemplate
                     WHERE dbo.TestMethods.Id = dbo.tempTemplate.TestMethodId);");

            // Non-null, index and foreign key are applied only after the update above has written
            // the template Ids.
            AlterColumn("dbo.TestMethods", "TargetTemplate_Id", c => c.Guid(nullable: false));
            CreateIndex("dbo.TestMethods", "TargetTemplate_Id");
            AddForeignKey("dbo.TestMethods", "TargetTemplate_Id", "dbo.TargetTemplates", "Id");
            DropTable("dbo.tempTemplate");
            DropTable("dbo.tempTargets");
            // The back-link column is no longer needed once test methods hold the template Id
            // themselves.
            DropColumn("dbo.TargetTemplates", "TestMethod_Id");

            //After migration, remodify the view to show data
            Sql(@"CREATE VIEW TestSummariesView AS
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

            // Moves TargetResolution from test methods to templates in three steps: add the
            // column, copy it through the TargetTemplate_Id join, then drop the old column.
            AddColumn("dbo.TargetTemplates", "TargetResolution", c => c.Double(nullable: false));
            Sql(@"UPDATE [dbo].[TargetTemplates]
                  SET [TargetResolution] = tm.[TargetResolution]
                  FROM [dbo].[TargetTemplates] AS tt
                  INNER JOIN [dbo].[TestMethods] AS tm ON tm.[TargetTemplate_Id] = tt.[Id]");
            // Dropped only after the update above has read it.
            DropColumn("dbo.TestMethods", "TargetResolution");

            //Alter column name for EnvironmentalReadings
            AlterColumn("dbo.EnvironmentalReadings", "ValueOf", c => c.Double(nullable: false));
            // Type and nullability are set under the old name first, then the column is renamed.
            RenameColumn("dbo.EnvironmentalReadings", "ValueOf", "Value");
        }
        
        /// <summary>
        /// Reverses Up roughly in reverse order, starting with the view that Up created last.
        /// </summary>
        public override void Down()
        {
            //Revert the view to make the models match
            Sql(@"DROP VIEW TestSummariesView;");

            // TargetResolution has to be copied back from the templates before the TargetTemplates
            // table is dropped further down.
            AddColumn("dbo.TestMethods", "TargetResolution", c => c.Double(nullable: false));
            Sql(@"UPDATE [dbo].[TestMethods]
                  SET [TargetResolution] = tt.[TargetResolution]
                  FROM [dbo].[TestMethods] AS tm
                  INNER JOIN [dbo].[TargetTemplates] AS tt ON tm.[TargetTemplate_Id] = tt.[Id]");
            DropColumn("dbo.TargetTemplates", "TargetResolution");

            //revert column change in EnvironmentalReading
            RenameColumn("dbo.EnvironmentalReadings", "Value", "ValueOf");
            // Runs under the restored name because the rename has to happen first.
            AlterColumn("dbo.EnvironmentalReadings", "ValueOf", c => c.Double(nullable: false));
            DropForeignKey("dbo.TestMethods", "TargetTemplate_Id", "dbo.TargetTemplates");
            DropIndex("dbo.TestMethods", new[] { "TargetTemplate_Id" });
            DropColumn("dbo.TestMethods", "TargetTemplate_Id");
            DropTable("dbo.TargetTemplates");
            DropColumn("dbo.TestMethods", "MeasurementMode");
            DropColumn("dbo.TriggerSettings", "TriggerPeriod");
            // Recreates the old machine table; its rows are rebuilt from the machine and axis
            // definitions before those tables are dropped.
            CreateTable(
                "dbo.Machines",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        Name = c.String(),
                        Resolution = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            AddColumn("dbo.TestDocuments", "Machine_Id", c => c.Guid());

            // One row per test document with its machine name and the resolution of its test
            // method's axis, kept only where that axis belongs to the document's own machine
            // definition.
            Sql(@"SELECT m.MachineName, a.Resolution, td.Id as TestDocument_Id
                  INTO Temp
                  FROM MachineDefinitions m, AxisDefinitions a, TestDocuments td, TestMethods tm
                  WHERE m.Id = td.MachineDefinition_Id
                  AND tm.Id = td.TestMethod_Id
                  AND a.Id = tm.AxisDefinition_Id
                  AND m.Id = a.MachineDefinition_Id");
            // One machine per distinct name and resolution pair, with fresh Ids; two definitions
            // that share both values, for example name M1 with resolution 11.7, become a single
            // machine.
            Sql(@"INSERT INTO Machines (Id, Name, Resolution) 
                  SELECT NEWID() AS Id, t.MachineName, t.Resolution
                  FROM Temp t
                  GROUP BY t.MachineName, t.Resolution");
            // Documents are matched back to the rebuilt machines by name and resolution, the same
            // pair used for grouping above.
            Sql(@"UPDATE TestDocuments
                  SET Machine_Id = q.Machine_Id
                  FROM (SELECT m.Id As Machine_Id, t.TestDocument_Id
	                  FROM Machines m, Temp t
	                  WHERE m.Name = t.MachineName
	                  AND m.Resolution = t.Resolution) q
                  WHERE TestDocuments.Id = q.TestDocument_Id");
            // The work table is dropped once the documents have their Machine_Id.
            DropTable("Temp");
            //Duplicate test methods were not removed, therefore TestMethods referenced by two TestDocs may now point to different machines
            //This will cause the test method / target templates to be duplicated the next time the test methods are loaded (Applicaton start)
            //Do not attempt to remove any test docs / test methods here to avoid migration errors
            AlterColumn("dbo.TestDocuments", "Machine_Id", c => c.Guid(nullable: false));
            // Index and foreign key follow the non-null change, so they cover the column only
            // after it has been filled.
            CreateIndex("dbo.TestDocuments", "Machine_Id");
            AddForeignKey("dbo.TestDocuments", "Machine_Id", "dbo.Machines", "Id");
            // The definition link is removed only after Machine_Id has been rebuilt from it.
            DropForeignKey("dbo.TestDocuments", "MachineDefinition_Id", "dbo.MachineDefinitions");
            DropIndex("dbo.TestDocuments", new[] { "MachineDefinition_Id" });
            DropColumn("dbo.TestDocuments", "MachineDefinition_Id");
            // Both foreign keys into the definition tables must be dropped before those tables can
            // be dropped.
            DropForeignKey("dbo.AxisDefinitions", "MachineDefinition_Id", "dbo.MachineDefinitions");
            DropForeignKey("dbo.TestMethods", "AxisDefinition_Id", "dbo.AxisDefinitions");
            DropIndex("dbo.TestMethods", new[] { "AxisDefinition_Id" });
            DropIndex("dbo.AxisDefinitions", new[] { "MachineDefinition_Id" });
            DropColumn("dbo.TestMethods", "AxisDefinition_Id");
            DropColumn("dbo.TestMethods", "TargetResolution");
            // Safe to drop once no foreign key refers to MachineDefinitions; the axis table's own
            // key to it was dropped above.
            DropTable("dbo.MachineDefinitions");
            DropTable("dbo.AxisDefinitions");
            // Last step, matching the first step of Up.
            DropColumn("dbo.TestMethods", "AveragingPeriod");
        }
    }
}
