-- Sample data: store 1 sells to store 2 on bill IS 42 and to no store on bills IS 43 and IS 44, the
-- last with a customer code that is not a number.

INSERT INTO Store VALUES
    (1, 'Fennoren Central Store', 'Fennoren Fresh', '12 Market Road', 'Gandhi Nagar', 'Near Bus Stand', 'Chennai', '600020',
     '044-2441 2000', '044-2441 2001', 'central@fennoren.example', '33761234567', 'CST-1122', 2),
    (2, 'Fennoren Hill Store', '', '4 Lake View Street', 'Fern Hill', NULL, 'Ooty', '643004',
     '0423-244 3100', NULL, NULL, '33769876543', NULL, 2);

INSERT INTO Customer VALUES (2, 'Fennoren Hill Store');

INSERT INTO BillHeader VALUES
    (1, '2026-12-01', 'IS', 42, 2, 2, 'DS ; 77', 'LR-5521', '2026-12-02', 3, '2026-12-03', 'Road',
     '2026-12-31', 37.50, 75.96, -0.46, 738.00, 'Handle with care'),
    (1, '2026-12-01', 'IS', 43, 2, 0, NULL, NULL, NULL, NULL, NULL, NULL,
     NULL, 0.00, 15.00, 0.00, 195.00, NULL),
    (1, '2026-12-01', 'IS', 44, 2, 'CASH', NULL, NULL, NULL, NULL, NULL, NULL,
     NULL, 0.00, 5.00, 0.00, 105.00, NULL);

INSERT INTO BillDetail VALUES
    (1, '2026-12-01', 'IS', 42, 1, true, 'P100', 'Basmati Rice 5 kg', 'Bag', 2, 120.00, 100.00, 10.00, 20.00, 0.00, 5.00, 9.00, 189.00),
    (1, '2026-12-01', 'IS', 42, 2, false, 'P900', 'Cloth Bag (free)', 'Nos', 1, 50.00, 0.00, 0.00, 0.00, 0.00, 5.00, 0.00, 0.00),
    (1, '2026-12-01', 'IS', 42, 3, true, 'P210', 'Sunflower Oil 1 l', 'Bottle', 3, 60.00, 50.00, 0.00, 0.00, 0.00, 12.50, 18.75, 168.75),
    (1, '2026-12-01', 'IS', 42, 4, true, 'P350', 'Steel Tiffin Box', 'Nos', 1, 400.00, 350.00, 5.00, 17.50, 0.00, 14.50, 48.21, 380.71),
    (1, '2026-12-01', 'IS', 43, 1, true, 'P100', 'Basmati Rice 5 kg', 'Bag', 1, 120.00, 100.00, 0.00, 0.00, 0.00, 5.00, 5.00, 105.00),
    (1, '2026-12-01', 'IS', 43, 2, true, 'P400', 'Tea Powder 500 g', 'Pack', 1, 90.00, 80.00, 0.00, 0.00, 0.00, 12.50, 10.00, 90.00),
    (1, '2026-12-01', 'IS', 44, 1, true, 'P100', 'Basmati Rice 5 kg', 'Bag', 1, 120.00, 100.00, 0.00, 0.00, 0.00, 5.00, 5.00, 105.00);

INSERT INTO DocBy VALUES (5, 'Swift Couriers');
INSERT INTO Area VALUES (9, 'Nilgiris');
INSERT INTO DCHeaderOtherInfo VALUES (1, '2026-12-01', 'IS', 42, 5, 9);

INSERT INTO OptionGroup VALUES ('Bill');
INSERT INTO OptionParameter VALUES ('BillFormat');
INSERT INTO NumberSeries VALUES ('IS');
