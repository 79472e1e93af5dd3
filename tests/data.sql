-- The tests' data, with dates relative to today. Loading it again starts afresh.
TRUNCATE ph_bill_line, ns_med_request, op_consult, item, patient;
INSERT INTO patient VALUES ('PT00000123', 'Anne O''Brien'), ('PT00000456', 'Ravi Kumar'), ('PT00000789', 'Mary Thomas');
INSERT INTO item VALUES ('IT1', 'Paracetamol 500mg'), ('IT2', 'Amoxicillin 250mg');
INSERT INTO ns_med_request VALUES
    (1, 'IT1', 'PT00000123', 'NS1', 'U1', CURRENT_DATE, 10),
    (2, 'IT2', 'PT00000456', 'NS2', 'U2', CURRENT_DATE - 1, 5),
    (3, 'IT1', 'PT00000789', 'NS1', 'U2', CURRENT_DATE, 2),
    (4, 'IT2', 'PT00000123', 'NS1', 'U1', CURRENT_DATE - 10, 3);
-- Request 1's item stands on bill B1 in two batches, billed this morning and not yet accepted.
INSERT INTO ph_bill_line VALUES
    ('B1', 1, 'IT1', 'BT1', 6, CURRENT_DATE + time '09:00', FALSE),
    ('B1', 1, 'IT1', 'BT2', 4, CURRENT_DATE + time '09:00', FALSE),
    ('B2', 2, 'IT2', 'BT3', 5, CURRENT_DATE - 1, TRUE),
    ('B3', 4, 'IT2', 'BT4', 3, CURRENT_DATE - 10, TRUE);
