-- The rows the example lists: two colleges.
INSERT INTO Collages (CollageNo, CollageName) VALUES (1, 'Engineering');
INSERT INTO Collages (CollageNo, CollageName) VALUES (2, 'Medicine')
