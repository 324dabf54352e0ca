TRUNCATE doctor, surgery, surgeryfavourite;
INSERT INTO doctor VALUES ('D1', 'JOHN SMITH'), ('D2', 'ANN LEE'), ('D3', 'RAJ NAIR');
INSERT INTO surgery (srcode, srname, hocode) VALUES ('S1', 'Appendectomy', 'H1'), ('S2', 'Cholecystectomy', 'H1'),
    ('S3', 'Hernia Repair', 'H1'), ('S4', 'Knee Replacement', 'H1'), ('S5', 'Gastrectomy', 'H2');
INSERT INTO surgeryfavourite VALUES ('D1', 'S1'), ('D1', 'S3'), ('D2', 'S2');
