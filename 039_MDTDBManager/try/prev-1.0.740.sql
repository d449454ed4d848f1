-- Turns a database made from 038_MDT/src/Database/SpecificationDB.sql back into the 1.0.740.0
-- format that every update step of frmChoosePrevDB.ExecuteUpdate acts on: single battery/UPS
-- efficiencies, no weight, 0th performance values, operational cost, heat recovery, voltage or
-- unit-system columns, line impedance before its split, and none of the hydro, water or propane
-- tables. Run after that script (make-prev-dbs.sh); one row each in the tables the data steps change.
DROP TABLE HydroGeneratorSpecs;
DROP TABLE WaterValveSpecs;
DROP TABLE WaterPipeSpecs;
DROP TABLE WaterStorageTankSpecs;
DROP TABLE WaterPumpSpecs;
DROP TABLE HeadVsFlowValues;
DROP TABLE HeadLossValues;
DROP TABLE VolumeVsLevelValues;
DROP TABLE PropaneGeneratorSpecs;
DROP TABLE PropaneTankSpecs;
ALTER TABLE BatterySpecs DROP COLUMN ChargeEff25, ChargeEff50, ChargeEff75, ChargeEff100, DischargeEff25, DischargeEff50,
    DischargeEff75, DischargeEff100, ChargeEff0, DischargeEff0, Weight, OpCost, VoltageReal, VoltageReactive, UnitSystem;
ALTER TABLE BatterySpecs ADD ChargingEfficiency FLOAT (53) NOT NULL DEFAULT ((1.0)), DischargingEfficiency FLOAT (53) NOT NULL DEFAULT ((1.0));
ALTER TABLE UPSSpecs DROP COLUMN ChargeEff25, ChargeEff50, ChargeEff75, ChargeEff100, DischargeEff25, DischargeEff50,
    DischargeEff75, DischargeEff100, ChargeEff0, DischargeEff0, Weight, OpCost, VoltageReal, VoltageReactive, UnitSystem;
ALTER TABLE UPSSpecs ADD ChargingEfficiency FLOAT (53) NOT NULL DEFAULT ((1.0)), DischargingEfficiency FLOAT (53) NOT NULL DEFAULT ((1.0));
ALTER TABLE DieselGeneratorSpecs DROP COLUMN Weight, Eff0, FUse0, OpCost, RecoverableHeatRate, VoltageReal, VoltageReactive, UnitSystem;
EXEC sp_rename @objname='LineSpecs.Resistance', @newname='Impedance', @objtype='COLUMN';
ALTER TABLE LineSpecs DROP COLUMN Weight, OpCost, Reactance, Capacity, UnitSystem;
INSERT INTO BatterySpecs (Id, GUID, StringID, Notes, MaxChargeRate, MaxDischargeRate, EnergyCapacity, MinStateOfCharge,
    MaxStateOfCharge, DesiredStateOfCharge, Cost, Volume, ChargingEfficiency, DischargingEfficiency)
    VALUES (1, '5b1c0f3e-4a0e-4f43-9a5e-0d5a4a1b2c01', 'Battery 100', NULL, 50, 50, 100, 0.2, 1, 0.8, 30000, 2, 0.85, 0.95);
INSERT INTO DieselGeneratorSpecs (Id, GUID, StringID, Notes, Capacity, StartupTime, StartProbabilities, StartFailMTTRDistStr,
    Cost, Eff25, Eff50, Eff75, Eff100, FUse25, FUse50, FUse75, FUse100, Volume)
    VALUES (1, '5b1c0f3e-4a0e-4f43-9a5e-0d5a4a1b2c02', 'Diesel 100', NULL, 100, 0.00625, '1.0', '2;E[0.25;0]',
    20000, 0.16, 0.21, 0.24, 0.25, 0.1, 0.15, 0.2, 0.3, 1);
INSERT INTO LineSpecs (Id, GUID, StringID, Notes, Impedance, Cost, Volume)
    VALUES (1, '5b1c0f3e-4a0e-4f43-9a5e-0d5a4a1b2c03', 'Line 1', NULL, 0.25, 1000, 1);
UPDATE VersionInfo SET Major = 1, Minor = 0, Build = 740, Revision = 0;
