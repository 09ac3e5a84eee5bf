-- Seed of the plant host stand-in's database (SQLite): the host tables and columns that the
-- callers' SQL names, with a few rows each. Key text columns use the host's CI collation (case
-- and trailing blanks ignored, as SQL Server compares).

-- Item master, process codes, painted item structure, pallets
CREATE TABLE RFIDItemBase (ItemBase nchar(13) NOT NULL PRIMARY KEY COLLATE CI, Description nchar(30) NOT NULL, Length numeric(6,3) NOT NULL, Width numeric(6,3) NOT NULL, Thickness numeric(6,3) NOT NULL, Species nchar(5) NOT NULL, SpeciesCharacteristic nchar(10) NOT NULL, ExteriorColor nchar(10) NOT NULL, FinishingCharacteristic nchar(10) NOT NULL COLLATE CI, Style nchar(5) NOT NULL, InsertProfile nchar(5) NOT NULL, InsertCharacteristic nchar(10) NOT NULL, InsertLength numeric(6,3), InsertWidth numeric(6,3), InsertThickness numeric(6,3), ProductGroup nchar(20) NOT NULL COLLATE CI, SubType1 nchar(25), PickLocation nchar(11), Department nchar(6), ModularLength nchar(10), ModularWidth nchar(10), ModularDetail nchar(6), SpecialCharacteristics nchar(30), InsertType nchar(10), InsideProfileHZ nchar(5), InsideProfileVT nchar(5), OutSideProfileHZ nchar(5), OutSideProfileVT nchar(5), SubType2 nchar(25), ModularDetailCharacteristics nvarchar(37));
INSERT INTO RFIDItemBase VALUES
 ('DR1530MPL', 'Door 15x30 maple raised', 15, 30, 0.75, 'MPL', 'SEL', 'NAT', 'UNF', 'RP', 'FLT', 'NONE', 0, 0, 0, 'DOOR', 'RAISED', 'A-01-01', 'DOORS', '15', '30', '', '', '', '', '', '', '', '', ''),
 ('DR1530MPLC', 'Door 15x30 maple cherry stain', 15, 30, 0.75, 'MPL', 'SEL', 'CHR', 'FIN', 'RP', 'FLT', 'NONE', 0, 0, 0, 'DOOR', 'RAISED', 'A-01-02', 'FINISH', '15', '30', '', '', '', '', '', '', '', '', ''),
 ('DF0630OAK', 'Drawer front 6x30 oak', 6.25, 30, 0.75, 'OAK', 'STD', 'NAT', 'UNF', 'SL', 'FLT', 'NONE', 0, 0, 0, 'DRWFRT', 'SLAB', 'B-02-01', 'DOORS', '6', '30', '', '', '', '', '', '', '', '', ''),
 ('PNL2436CHY', 'End panel 24x36 cherry', 24, 36.5, 0.5, 'CHY', 'STD', 'NAT', 'UNF', 'FP', 'FLT', 'NONE', 0, 0, 0, 'PANEL', 'FLAT', 'C-03-01', 'PANELS', '24', '36', '', '', '', '', '', '', '', '', '');
CREATE TABLE RFIDProcessCode (ProductGroup nchar(30) NOT NULL COLLATE CI, FinishingCharacteristic nchar(10) NOT NULL COLLATE CI, ProcessCode int NOT NULL);
INSERT INTO RFIDProcessCode VALUES ('DOOR', 'UNF', 1), ('DOOR', 'FIN', 3), ('DRWFRT', 'UNF', 2), ('PANEL', 'UNF', 4);
-- The item of a tag as the lookups read it: process code as status, thickness as Z axis.
CREATE VIEW tbl_rfid_item_base AS SELECT i.ItemBase AS rfid_tag, i.ItemBase AS item_base, p.ProcessCode AS status, i.Thickness AS conversion_factor FROM RFIDItemBase i LEFT JOIN RFIDProcessCode p ON p.ProductGroup = i.ProductGroup AND p.FinishingCharacteristic = i.FinishingCharacteristic;
CREATE TABLE PaintedItemStructure (ComponentItemBase nchar(13) NOT NULL COLLATE CI, ComponentItemDescription nchar(30) NOT NULL, ParentItemColor nchar(5) NOT NULL COLLATE CI, ParentItemBase nchar(13) NOT NULL COLLATE CI, ParentItemDescription nchar(30) NOT NULL);
INSERT INTO PaintedItemStructure VALUES ('DR1530MPL', 'Door 15x30 maple raised', 'CH', 'DR1530MPLC', 'Door 15x30 maple cherry stain');
CREATE VIEW tbl_painted_item_lookup AS SELECT ComponentItemBase AS rfid_tag, ComponentItemBase AS component_item_base, ComponentItemDescription AS component_item_description, ParentItemColor AS parent_item_color, ParentItemBase AS parent_item_base, ParentItemDescription AS parent_item_description FROM PaintedItemStructure;
CREATE TABLE moItemLoc (PalletID nchar(8) NOT NULL COLLATE CI, ItemBase nchar(13) NOT NULL, BaseLength numeric(6,3), BaseWidth numeric(6,3), Quantity int, Species nchar(5), Style nchar(5), OrderNo nchar(10), Color nchar(5), ProductGroup nchar(20), ModularDetailCharacteristics nvarchar(37), ProcessCode int);
INSERT INTO moItemLoc VALUES ('GP000101', 'DR1530MPL', 15, 30, 6, 'MPL', 'RP', 'SO10001', 'CH', 'DOOR', '', 1), ('GP000101', 'DF0630OAK', 6.25, 30, 4, 'OAK', 'SL', 'SO10001', 'CH', 'DRWFRT', '', 2);

-- Master table codes and their cross references
CREATE TABLE MasterTable (TYPE nchar(6) NOT NULL COLLATE CI, LocationID nchar(2) NOT NULL, Code nchar(10) NOT NULL COLLATE CI, CodeData nchar(50) NOT NULL, CodeData2 nchar(50) NOT NULL COLLATE CI);
INSERT INTO MasterTable VALUES
 ('COLOR', '01', 'CH', 'Cherry', 'CH'), ('COLOR', '01', 'NT', 'Natural', 'NT'), ('COLOR', '01', 'ES', 'Espresso', 'ES'),
 ('GLZCLR', '01', 'BG', 'Brown glaze', ''), ('WW2GLZ', '01', 'WB', 'White base glaze', ''), ('SPCCHR', '01', 'DS', 'Distressed', ''),
 ('RECODE', '01', 'DMG', 'Damaged part', 'Inventory Control'), ('RECODE', '01', 'MIS', 'Mislabeled', 'Inventory Control'),
 ('RECODE', '01', 'KDM', 'Tag damaged', 'Kill Tag'), ('RECODE', '01', 'KSC', 'Part scrapped', 'Kill Tag'), ('RECODE', '01', 'NEW', 'New part', 'Initialize Tags'),
 ('RECODE', '01', 'RTG', 'Tag lost', 'Initialize Tags'), ('RECODE', '01', 'RPF', 'Finish repaired', 'Repair Finish'), ('RECODE', '01', 'PNT', 'Painted', 'Paint Recode'),
 ('RECODE', '01', 'RRS', 'Recode', 'RecodeReasons'), ('RECODE', '01', 'RSC', 'Scrapped', 'RecodeReasons');
CREATE TABLE MasterTableXRef (GroupingType nchar(12) NOT NULL COLLATE CI, LocationID nchar(2) NOT NULL, Code1 nchar(10) NOT NULL COLLATE CI, Code2 nchar(10) NOT NULL);
INSERT INTO MasterTableXRef VALUES ('COLORGLAZE', '01', 'CH', 'BG');
CREATE TABLE moItm (ItemBase nchar(12) NOT NULL COLLATE CI, ProductGroup nchar(10) NOT NULL COLLATE CI, Code nchar(10) NOT NULL, CodeData nchar(50) NOT NULL);
INSERT INTO moItm VALUES ('DR1530MPL', 'DOOR', 'CH', 'Cherry'), ('DR1530MPL', 'DOOR', 'NT', 'Natural');

-- Users (badges), read locations, stations
CREATE TABLE RFIDKronosBadgeNo (Badge_Number nchar(10) NOT NULL PRIMARY KEY COLLATE CI, Employee_Name nchar(30) NOT NULL, Location nchar(3) NOT NULL);
INSERT INTO RFIDKronosBadgeNo VALUES ('1001', 'Pat Miller', 'P01'), ('1002', 'Sam Ortiz', 'P01');
CREATE TABLE RFIDBadgeNoRights (Badge_Number nchar(10) NOT NULL COLLATE CI, ReadLocation nchar(10) NOT NULL COLLATE CI);
INSERT INTO RFIDBadgeNoRights VALUES ('1001', 'RECODE01'), ('1002', 'RECODE01');
CREATE TABLE RFIDReadLocation (RFIDAntennaID int NOT NULL, ReadLocation nchar(10) NOT NULL COLLATE CI, TransactionStyle nchar(10) NOT NULL, PPHLocation nchar(10) NOT NULL, DefaultPalletID nchar(8) NOT NULL, AuditType nchar(10) NOT NULL, ItemLevel nchar(1) NOT NULL, TransactionMode nchar(1) NOT NULL, InventoryStatus nchar(10) NOT NULL, Active bit NOT NULL, Description nchar(40) NOT NULL, PlantArea nchar(3) NOT NULL, PalletIDSuffix nchar(3) NOT NULL, RepairPriorityType nvarchar(5));
INSERT INTO RFIDReadLocation VALUES (1, 'RECODE01', 'RECODE', 'P01RC', 'GP000101', 'NONE', 'I', 'A', 'AVAIL', 1, 'Recoding station 1', 'P01', 'R01', 'STD');
-- A user as looked up by badge: full read location is the badge number.
CREATE VIEW tblCALVENEXUser AS SELECT k.Badge_Number AS badgenumber, k.Employee_Name AS employeename, r.ReadLocation AS readlocation, k.Badge_Number AS fullreadlocation FROM RFIDKronosBadgeNo k LEFT JOIN RFIDBadgeNoRights r ON r.Badge_Number = k.Badge_Number;
CREATE VIEW tblCALVENEXStationMap AS SELECT ReadLocation AS readlocation, PalletIDSuffix AS palletidsuffix FROM RFIDReadLocation;
-- Stations of the data service, found by the caller's address; their last status.
CREATE TABLE Station (StationId INTEGER PRIMARY KEY, Name nvarchar(30) NOT NULL, Description nvarchar(50) NOT NULL, IPAddress nvarchar(40) NOT NULL COLLATE CI, StationAlias nvarchar(30) NOT NULL, PlantCode int NOT NULL, LoggedOn bit NOT NULL DEFAULT 0, StatusTime datetime, UpTime nvarchar(30), IsEnabled bit, IsRunning bit, ReaderOnLine bit, SoftwareVersion nvarchar(30), FirmwareVersion nvarchar(30));
INSERT INTO Station (StationId, Name, Description, IPAddress, StationAlias, PlantCode) VALUES (1, 'RECODE01', 'Recoding station 1', '127.0.0.1', 'RC1', 1);

-- Tag observations logged through the data service, with their sub-codes
CREATE TABLE TagObservation (RecordId INTEGER PRIMARY KEY, TagUniqueId nvarchar(20) COLLATE CI, Timestamp datetime NOT NULL, EPCData nvarchar(64), AreaName nvarchar(30), ReaderId int, Antenna int, ObservationType nvarchar(20) COLLATE CI, GroupId nvarchar(40), Location nvarchar(30), UserId nvarchar(30), LocationCode nvarchar(30), DefectCode nvarchar(30), Comment nvarchar(255), RecodeDeterminesScrapStatus bit, Code3 nvarchar(30), Code4 nvarchar(30));
-- Pre-finish observations (colour in the comment) of finish tags DR1530MPLC #103 (one), #102 (two), #104 (a colour without a painted item)
INSERT INTO TagObservation (TagUniqueId, Timestamp, EPCData, AreaName, ReaderId, Antenna, ObservationType, Comment) VALUES
 ('9306546256019559', '2026-12-14 07:00:00.000', '21E01BECCCCB53CC0000104127AD0067', 'PAINT01', 1, 1, 'Pre-FIN In', 'CH'),
 ('9306546256019558', '2026-12-14 07:00:00.000', '21E01BECCCCB53CC0000104127AD0066', 'PAINT01', 1, 1, 'Pre-FIN In', 'CH'),
 ('9306546256019558', '2026-12-14 07:05:00.000', '21E01BECCCCB53CC0000104127AD0066', 'PAINT01', 1, 1, 'Pre-FIN In', 'NT'),
 ('9306546256019560', '2026-12-14 07:00:00.000', '21E01BECCCCB53CC0000104127AD0068', 'PAINT01', 1, 1, 'Pre-FIN In', 'ES');
CREATE TABLE TagObservationSubCode (RecordId int NOT NULL, Code1 nvarchar(30), Code2 nvarchar(30), Flag1 bit);

-- Stored procedures: parameters in call order, body in T-SQL as the host translates it. The
-- observation type arrives cut to its first 6 characters (the callers' parameter size).
CREATE TABLE HostProcedure (Name nvarchar(128) PRIMARY KEY COLLATE CI, Params nvarchar(200), Body nvarchar(2000));
INSERT INTO HostProcedure VALUES
 ('SP_CALVENEX_GetTagHistory', '@TagUniqueId', 'SELECT Timestamp, EPCData, AreaName, ReaderId, Antenna, ObservationType, Location, UserId, LocationCode, DefectCode, Comment, RecodeDeterminesScrapStatus, GroupId FROM TagObservation WHERE TagUniqueId = @TagUniqueId ORDER BY Timestamp, RecordId'),
 ('SP_CALVENEX_GetTagHistoryByObservationType', '@TagUniqueId,@ObservationType', 'SELECT Timestamp, EPCData, AreaName, ReaderId, Antenna, ObservationType, Location, UserId, LocationCode, DefectCode, Comment, RecodeDeterminesScrapStatus, GroupId FROM TagObservation WHERE TagUniqueId = @TagUniqueId AND substr(ObservationType, 1, 6) = @ObservationType ORDER BY Timestamp, RecordId');

CREATE TABLE HostInfo (Name nvarchar(30) PRIMARY KEY, Value nvarchar(100));
INSERT INTO HostInfo VALUES ('Version', '1.0.0 (stand-in)');
