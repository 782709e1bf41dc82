-- Seed data: loaded once by run/start after schema.sql.

INSERT INTO npa_system VALUES ('Welnono Financial Services', 'Welnono Cooperative Bank');

INSERT INTO npa_branch VALUES
    ('B001', 'Main Branch', 'INR', 'en', '2026-12-15'),
    ('B002', 'City Branch', 'INR', 'en', '2026-12-15');

INSERT INTO npa_product VALUES ('TL', 'Term Loan'), ('CC', 'Cash Credit');

INSERT INTO npa_account VALUES
    ('B001', 'TL', '1001', 'Asha Traders',       'NPA',     120000.00, 118500.00, '2025-03-31', 50000.00),
    ('B001', 'CC', '1002', 'Bala Textiles',      'NPA',      80000.00,  79000.00, '2025-06-30', 80000.00),
    ('B001', 'TL', '1003', 'Chitra Foods',       'REGULAR',  45000.00,  45000.00, NULL, NULL),
    ('B001', 'TL', '1004', 'Deepak Motors',      'NPA',      30000.00,  29000.00, '2024-09-30', 30000.00),
    ('B001', 'TL', '1005', 'Esha Pharma',        'REGULAR', 200000.00, 198000.00, NULL, NULL),
    ('B001', 'CC', '1006', 'Farid Steel',        'REGULAR',  60000.00,  60000.00, NULL, NULL),
    ('B001', 'TL', '1007', 'Jaya Exports',       'REGULAR',  75000.00,  74000.00, NULL, NULL),
    ('B001', 'TL', '1008', 'Kamal Builders',     'REGULAR', 300000.00, 295000.00, NULL, NULL),
    ('B001', 'CC', '1009', 'Lata Stores',        'REGULAR',  25000.00,  25000.00, NULL, NULL),
    ('B001', 'CC', '1010', 'Mohan Dairy',        'REGULAR',  55000.00,  54000.00, NULL, NULL),
    ('B001', 'TL', '1011', 'Nila Prints',        'REGULAR',  90000.00,  89000.00, NULL, NULL),
    ('B001', 'TL', '1012', 'Om Logistics',       'REGULAR', 110000.00, 108000.00, NULL, NULL),
    ('B001', 'TL', '1013', 'Bina Fabrics',       'REGULAR',  68000.00,  67000.00, NULL, NULL),
    ('B002', 'TL', '2001', 'Gopal Agencies',     'NPA',      95000.00,  94000.00, '2025-05-15', 90000.00),
    ('B002', 'TL', '2004', 'Pooja Tiles',        'REGULAR',  40000.00,  40000.00, NULL, NULL),
    ('B002', 'TL', '2005', 'Quadri Metals',      'REGULAR',  65000.00,  64000.00, NULL, NULL),
    ('B002', 'TL', '2006', 'Ravi Transport',     'REGULAR',  85000.00,  84000.00, NULL, NULL),
    ('B002', 'TL', '2007', 'Sunita Crafts',      'REGULAR',  35000.00,  35000.00, NULL, NULL),
    ('B002', 'TL', '2008', 'Tarun Motors',       'REGULAR', 120000.00, 119000.00, NULL, NULL),
    ('B002', 'TL', '2009', 'Uma Bakers',         'REGULAR',  15000.00,  15000.00, NULL, NULL),
    ('B002', 'CC', '2010', 'Vimal Paints',       'REGULAR',  45000.00,  45000.00, NULL, NULL),
    ('B002', 'CC', '2011', 'Waman Cycles',       'REGULAR',  52000.00,  51000.00, NULL, NULL),
    ('B002', 'CC', '2012', 'Yash Optics',        'REGULAR',  61000.00,  60000.00, NULL, NULL),
    ('B002', 'TL', '2013', 'Zeenat Foods',       'REGULAR',  48000.00,  47000.00, NULL, NULL),
    ('B002', 'TL', '2014', 'Anil Hardware',      'REGULAR',  58000.00,  57000.00, NULL, NULL),
    ('B002', 'CC', '2002', 'Hari Electricals',   'REGULAR',  70000.00,  70000.00, NULL, NULL),
    ('B002', 'TL', '2003', 'Indu Garments',      'REGULAR', 150000.00, 149000.00, NULL, NULL);

INSERT INTO npa_job_role VALUES ('NPAOFF', 'NPA officer'), ('TELLER', 'Teller');

INSERT INTO npa_user VALUES
    ('MAKER1',   'Meena Rao',   'NPAOFF', 'B001'),
    ('CHECKER1', 'Kiran Shah',  'NPAOFF', 'B001'),
    ('TELLER1',  'Tara Singh',  'TELLER', 'B001');

INSERT INTO npa_menu VALUES
    ('M00',   NULL,  'M', 'Main',                          '/UI_login.aspx',                    NULL, NULL, NULL, NULL, 0),
    ('M05',   'M00', 'M', 'Main/NPA',                      '/UI_login.aspx?MENU=M05',           NULL, NULL, NULL, NULL, 5),
    ('M0501', 'M05', 'S', 'Main/NPA/NPA Marking',          '/UL_NPA_Marking_Add.aspx',          'UL_NPA_Marking_Add',          'NPAMRK',  'S', 'NMCFGUARDHVPELZ', 1),
    ('M0502', 'M05', 'S', 'Main/NPA/NPA Marking View',     '/UL_NPA_Marking_View.aspx',         'UL_NPA_Marking_View',         'NPAMRKV', 'S', 'NMCFGUARDHVPELZ', 2),
    ('M0503', 'M05', 'S', 'Main/NPA/NPA Migration',        '/UL_NPA_Migration_Add.aspx',        'UL_NPA_Migration_Add',        'NPAMIG',  'S', 'NMCFGUARDHVPELZ', 3),
    ('M0504', 'M05', 'S', 'Main/NPA/NPA Consolidation',    '/UL_NPAConsolidation_Add.aspx',     'UL_NPAConsolidation_Add',     'NPACON',  'S', 'NMCFGUARDHVPELZ', 4),
    ('M0505', 'M05', 'S', 'Main/NPA/NPA Text File',        '/UL_NPATxtFileGeneration_Rpt.aspx', 'UL_NPATxtFileGeneration_Rpt', 'NPATXT',  'S', 'LPE', 5),
    ('M09',   'M00', 'M', 'Main/Teller',                   '/UI_login.aspx?MENU=M09',           NULL, NULL, NULL, NULL, 9);

INSERT INTO npa_role_menu VALUES
    ('NPAOFF', 'M00'), ('NPAOFF', 'M05'),
    ('NPAOFF', 'M0501'), ('NPAOFF', 'M0502'), ('NPAOFF', 'M0503'), ('NPAOFF', 'M0504'), ('NPAOFF', 'M0505'),
    ('TELLER', 'M00'), ('TELLER', 'M09');
