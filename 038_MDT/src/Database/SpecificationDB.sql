-- Schema of the specification database (SpecificationDB.mdf), in T-SQL: the tables and columns
-- that SpecificationDBDataSet and its table adapters read and write, with the types, nullability
-- and defaults they and the database manager's upgrade steps (039 frmChoosePrevDB) use. The
-- version row names the last upgrade step these tables already hold (1.4.2799.0), so the manager
-- treats a database made from this script as current up to that step.
-- The SQL Server stand-in (stubs/SqlServerStandIn, --init) runs it on an empty database.

CREATE TABLE BatterySpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    MaxChargeRate          FLOAT (53) NOT NULL,
    MaxDischargeRate       FLOAT (53) NOT NULL,
    EnergyCapacity         FLOAT (53) NOT NULL,
    MinStateOfCharge       FLOAT (53) NOT NULL,
    MaxStateOfCharge       FLOAT (53) NOT NULL,
    DesiredStateOfCharge   FLOAT (53) NOT NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    ChargeEff25            FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    ChargeEff50            FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    ChargeEff75            FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    ChargeEff100           FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff25         FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff50         FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff75         FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff100        FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    ChargeEff0             FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff0          FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE DieselGeneratorSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    StartupTime            FLOAT (53) NOT NULL,
    StartProbabilities     TEXT NOT NULL,
    StartFailMTTRDistStr   TEXT NOT NULL,
    Cost                   MONEY NOT NULL,
    Eff25                  FLOAT (53) NOT NULL,
    Eff50                  FLOAT (53) NOT NULL,
    Eff75                  FLOAT (53) NOT NULL,
    Eff100                 FLOAT (53) NOT NULL,
    FUse25                 FLOAT (53) NOT NULL,
    FUse50                 FLOAT (53) NOT NULL,
    FUse75                 FLOAT (53) NOT NULL,
    FUse100                FLOAT (53) NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Eff0                   FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    FUse0                  FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    RecoverableHeatRate    FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE DieselTankSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NOT NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE FailureModes (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    OwnerGUID              UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    MTBFDistStr            TEXT NOT NULL,
    MTTRDistStr            TEXT NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE HeadLossValues (
    Id                     INT NOT NULL,
    ValveID                UNIQUEIDENTIFIER NOT NULL,
    Flowrate               FLOAT (53) DEFAULT ((0)) NOT NULL,
    HeadLoss               FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE HeadVsFlowValues (
    Id                     INT NOT NULL,
    PumpID                 UNIQUEIDENTIFIER NOT NULL,
    Head                   FLOAT (53) DEFAULT ((0)) NOT NULL,
    Flowrate               FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE HydroGeneratorSpecs (
    Id                     INT NOT NULL,
    Guid                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    Cost                   MONEY DEFAULT ((0)) NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE InverterSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE LineSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Resistance             FLOAT (53) NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    Reactance              FLOAT (53) DEFAULT ((0)) NOT NULL,
    Capacity               FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE NaturalGasGeneratorSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    StartupTime            FLOAT (53) NOT NULL,
    StartProbabilities     TEXT NOT NULL,
    StartFailMTTRDistStr   TEXT NOT NULL,
    Cost                   MONEY NOT NULL,
    Eff25                  FLOAT (53) NOT NULL,
    Eff50                  FLOAT (53) NOT NULL,
    Eff75                  FLOAT (53) NOT NULL,
    Eff100                 FLOAT (53) NOT NULL,
    FUse25                 FLOAT (53) NOT NULL,
    FUse50                 FLOAT (53) NOT NULL,
    FUse75                 FLOAT (53) NOT NULL,
    FUse100                FLOAT (53) NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Eff0                   FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    FUse0                  FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    RecoverableHeatRate    FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE PropaneGeneratorSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    Capacity               FLOAT (53) NULL,
    StartupTime            FLOAT (53) DEFAULT ((0.00625)) NOT NULL,
    StartProbabilities     TEXT DEFAULT ('1.0') NOT NULL,
    StartFailMTTRDistStr   TEXT DEFAULT ('2;E[0.25;0]') NOT NULL,
    Cost                   MONEY DEFAULT ((0.0)) NOT NULL,
    Eff25                  FLOAT (53) DEFAULT ((0.16)) NOT NULL,
    Eff50                  FLOAT (53) DEFAULT ((0.21)) NOT NULL,
    Eff75                  FLOAT (53) DEFAULT ((0.24)) NOT NULL,
    Eff100                 FLOAT (53) DEFAULT ((0.25)) NOT NULL,
    FUse25                 FLOAT (53) DEFAULT ((0.021)) NOT NULL,
    FUse50                 FLOAT (53) DEFAULT ((0.156)) NOT NULL,
    FUse75                 FLOAT (53) DEFAULT ((0.143)) NOT NULL,
    FUse100                FLOAT (53) DEFAULT ((0.013)) NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0.0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Eff0                   FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    FUse0                  FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    RecoverableHeatRate    FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE PropaneTankSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    Capacity               FLOAT (53) NOT NULL,
    Cost                   MONEY DEFAULT ((0.0)) NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0.0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE SolarGeneratorSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE SwitchSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    Resistance             FLOAT (53) DEFAULT ((0)) NOT NULL,
    Reactance              FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE TransformerSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NOT NULL,
    Type                   TEXT NOT NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    Resistance             FLOAT (53) DEFAULT ((0)) NOT NULL,
    Reactance              FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE UPSSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    MaxChargeRate          FLOAT (53) NOT NULL,
    MaxDischargeRate       FLOAT (53) NOT NULL,
    EnergyCapacity         FLOAT (53) NOT NULL,
    MinStateOfCharge       FLOAT (53) NOT NULL,
    MaxStateOfCharge       FLOAT (53) NOT NULL,
    DesiredStateOfCharge   FLOAT (53) NOT NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    ChargeEff25            FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    ChargeEff50            FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    ChargeEff75            FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    ChargeEff100           FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff25         FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff50         FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff75         FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff100        FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    ChargeEff0             FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    DischargeEff0          FLOAT (53) DEFAULT ((1.0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE VersionInfo (
    Id                     INT NOT NULL,
    Title                  TEXT NULL,
    Major                  INT DEFAULT ((1)) NOT NULL,
    Minor                  INT DEFAULT ((1)) NOT NULL,
    Build                  INT DEFAULT ((1)) NOT NULL,
    Revision               INT DEFAULT ((1)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE VolumeVsLevelValues (
    Id                     INT NOT NULL,
    TankID                 UNIQUEIDENTIFIER NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Level                  FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE WaterPipeSpecs (
    Id                     INT NOT NULL,
    Guid                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    Cost                   MONEY DEFAULT ((0)) NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    Diameter               FLOAT (53) DEFAULT ((0)) NOT NULL,
    RoughnessCoeff         FLOAT (53) DEFAULT ((0)) NOT NULL,
    MinorLossCoeff         FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE WaterPumpSpecs (
    Id                     INT NOT NULL,
    Guid                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Cost                   MONEY DEFAULT ((0)) NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    Type                   INT DEFAULT ((0)) NOT NULL,
    PowerSetting           FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE WaterStorageTankSpecs (
    Id                     INT NOT NULL,
    Guid                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    Cost                   MONEY DEFAULT ((0)) NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    Diameter               FLOAT (53) DEFAULT ((0)) NOT NULL,
    MinWaterLevel          FLOAT (53) DEFAULT ((0)) NOT NULL,
    MaxWaterLevel          FLOAT (53) DEFAULT ((0)) NOT NULL,
    Overflow               BIT DEFAULT ((1)) NOT NULL,
    MinVolume              FLOAT (53) DEFAULT ((0)) NOT NULL,
    Shape                  INT DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE WaterValveSpecs (
    Id                     INT NOT NULL,
    Guid                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    Cost                   MONEY DEFAULT ((0)) NOT NULL,
    Volume                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    Diameter               FLOAT (53) DEFAULT ((0)) NOT NULL,
    MinorLossCoeff         FLOAT (53) DEFAULT ((0)) NOT NULL,
    Type                   INT DEFAULT ((0)) NOT NULL,
    Flow                   FLOAT (53) DEFAULT ((0)) NOT NULL,
    Pressure               FLOAT (53) DEFAULT ((0)) NOT NULL,
    TCVLossCoefficient     FLOAT (53) DEFAULT ((1)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);

CREATE TABLE WindGeneratorSpecs (
    Id                     INT NOT NULL,
    GUID                   UNIQUEIDENTIFIER NOT NULL,
    StringID               TEXT NOT NULL,
    Notes                  TEXT NULL,
    UnitSystem             TEXT DEFAULT ('SI') NOT NULL,
    Capacity               FLOAT (53) NULL,
    Cost                   MONEY NOT NULL,
    Volume                 FLOAT (53) NOT NULL,
    Weight                 FLOAT (53) DEFAULT ((0)) NOT NULL,
    OpCost                 MONEY DEFAULT ((0)) NOT NULL,
    VoltageReal            FLOAT (53) DEFAULT ((0)) NOT NULL,
    VoltageReactive        FLOAT (53) DEFAULT ((0)) NOT NULL,
    PRIMARY KEY CLUSTERED (Id ASC)
);
INSERT INTO VersionInfo (Id, Title, Major, Minor, Build, Revision) VALUES (1, '', 1, 4, 2799, 0);
