-- A few stores and transfers for the example and the tests.
INSERT INTO Setup VALUES ('Fennoren Retail');
INSERT INTO Store VALUES
    (1, 'Central Store', 'Fennoren Central', '12 Market Road', NULL, 'Kochi', '0484 220011', 'TIN-1001', 'DL-501', 2, 0),
    (2, 'Harbour Store', 'Fennoren Harbour', '4 Quay Street', 'Fort', NULL, '0484 330022', 'TIN-2002', '', 2, 0);
INSERT INTO TransferOut VALUES
    (1, 'TO', 42, 2, '2026-12-01', 0, 'Urgent restock'),
    (1, 'TO', 43, 2, '2026-12-02', 1, 'Sent twice');
INSERT INTO TransferOutDetail VALUES
    (1, 'TO', 42, 1, 'Titan', 'Wall Clock', 'B-17', 2, 450.25, 599),
    (1, 'TO', 42, 2, 'Casio', 'Alarm Clock', 'B-03', 3, 120, 150),
    (1, 'TO', 42, 3, 'Fastrack', 'Sports Watch', NULL, 1, 999.5, 1295),
    (1, 'TO', 43, 1, 'Casio', 'Alarm Clock', 'B-03', 5, 120, 150);
