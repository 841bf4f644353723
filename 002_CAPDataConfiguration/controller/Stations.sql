CREATE TABLE Stations (
    StationNumber INT NOT NULL PRIMARY KEY
);
