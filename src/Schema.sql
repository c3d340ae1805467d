-- Tables the program reads and writes (SQL Server).

-- Banjo database (secondary connection): the jobs that DBManager.LookupBanjoJobByJobNo reads.
CREATE TABLE BanjoJob (
    JobOrder  varchar(20)   NOT NULL PRIMARY KEY,
    fparent   varchar(25)   NOT NULL,
    fquantity decimal(15,5) NOT NULL
);

-- GalaxyTrack database (primary connection): tags written, logged by DBManager.LogTagObservation.
CREATE TABLE TagObservation (
    IdentKey        bigint IDENTITY(1,1) PRIMARY KEY,
    ObservationDate datetime     NOT NULL,
    EPCData         varchar(256) NULL,
    RFIDTID         varchar(256) NULL,
    Antenna         int          NOT NULL,
    StationName     varchar(50)  NULL,
    ObsType         varchar(20)  NOT NULL,
    ErrorCode       int          NOT NULL
);

-- GalaxyTrack database: the serial numbers SerialNumberStore issues each day.
CREATE TABLE SerialNumberLog (
    MfrDate      datetime NOT NULL,
    SerialNumber int      NOT NULL
);
