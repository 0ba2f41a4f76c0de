-- Seed of the ACSystem stand-in: the tables and columns that BatchImagePath reads, and sample batches.
-- %CAPTURE_SERVER% is the sample server folder (ServerPath).
CREATE TABLE Processes (ProcessID INTEGER PRIMARY KEY, Name TEXT);
CREATE TABLE BatchDef (BatchDefID INTEGER PRIMARY KEY, OriginalBatchDefID INTEGER);
CREATE TABLE Batch (BatchID INTEGER PRIMARY KEY, ImageDir TEXT);
CREATE TABLE BatchCatalog (ExternalBatchID INTEGER PRIMARY KEY, BatchName TEXT, CreationDate DATETIME, ProcessID INTEGER,
  State INTEGER, Priority INTEGER, ClassName TEXT, ContainsErrors INTEGER, BatchDefID INTEGER);

INSERT INTO Processes VALUES (1, 'Scan'), (2, 'Validation'), (3, 'Recognition'), (4, 'Export');
INSERT INTO BatchDef VALUES (10, 3), (11, 3), (20, 5);
-- 0000001A: ImageDir set, folder there; 0000001B, 0000002C: no ImageDir, found through PubTypes;
-- 0000002D: ImageDir set, folder gone (released).
INSERT INTO Batch VALUES (26, '%CAPTURE_SERVER%\Images\Scan'), (27, NULL), (45, '%CAPTURE_SERVER%\Images\Claims');
INSERT INTO BatchCatalog VALUES
  (26, 'INV-0001', '2026-11-02 09:15:00', 1, 2, 5, 'Invoices', 0, 10),
  (27, 'INV-0002', '2026-11-03 14:40:00', 2, 8, 5, 'Invoices', 0, 11),
  (44, 'CLM-0001', '2026-11-20 08:05:00', 3, 32, 3, 'Claims', 1, 20),
  (45, 'CLM-0002', '2026-11-21 16:30:00', 4, 64, 3, 'Claims', 0, 20);
