-- Turns a database made from 038_MDT/src/Database/SpecificationDB.sql back into the 1.4.1929.0
-- format: before the propane tables (1.4.2149) and the fossil idle fix (1.4.2799); two tables also
-- lack the unit system that the 1.4.1929 step adds again. Run after that script (make-prev-dbs.sh).
DROP TABLE PropaneGeneratorSpecs;
DROP TABLE PropaneTankSpecs;
ALTER TABLE WindGeneratorSpecs DROP COLUMN UnitSystem;
ALTER TABLE WaterPumpSpecs DROP COLUMN UnitSystem;
INSERT INTO NaturalGasGeneratorSpecs (Id, GUID, StringID, Notes, Capacity, StartupTime, StartProbabilities, StartFailMTTRDistStr,
    Cost, Eff25, Eff50, Eff75, Eff100, FUse25, FUse50, FUse75, FUse100, Volume, Weight, Eff0, FUse0, OpCost, RecoverableHeatRate)
    VALUES (1, '5b1c0f3e-4a0e-4f43-9a5e-0d5a4a1b2c04', 'Gas 50', NULL, 50, 0.00625, '1.0', '2;E[0.25;0]',
    15000, 0.16, 0.21, 0.24, 0.25, 0.1, 0.15, 0.2, 0.4, 1, 400, 0, 1.0, 0, 0);
UPDATE VersionInfo SET Major = 1, Minor = 4, Build = 1929, Revision = 0;
