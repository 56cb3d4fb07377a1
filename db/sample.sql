-- The least data to try each job: a branch, two stores, three items, two vendors, an open purchase
-- order (POR MS2600001) and a saved receipt (PUR MS2600001) with its batches and ledger lines.
insert into glbranch values (1, 'Head Office', 0);
insert into icloca values (1, 1, 'Main Store', 'MS', '1101', 0, 0), (2, 1, 'Warehouse', 'WH', '1102', 0, 0);
insert into glaccts values (1, '1101', 'Stock - Main Store', null, null), (1, '1102', 'Stock - Warehouse', null, null),
  (1, '2001', 'Alpha Traders', '021-5550101', null), (1, '2002', 'Beta Supplies', '042-5550202', null);
insert into icitembrands values (1, 'Acme');
insert into icitems values (101, 'Ball Pen Blue', 12, 'BOX', 'PCS', 17, 12.50, 1, 0, 0),
  (102, 'A4 Paper Ream', 5, 'CTN', 'REAM', 17, 950, null, 0, 0),
  (103, 'Stapler', 10, 'BOX', 'PCS', 0, 275, null, 0, 0);

insert into glmast (brancode, vochtype, vochno, vochdate, corrcode, corrdesc, prtyname, telno, locacode, locadesc, locaprefix,
  cartamnt, invdisca, invdiscp, docstatus, iscancel, entruser, entrdate)
values (1, 'POR', 'MS2600001', '2026-12-01', '2002', 'Beta Supplies', 'Beta Supplies', '042-5550202', 1, 'Main Store', 'MS',
  0, 0, 0, 'OPEN', 0, 'admin', '20261201 10:00'),
  (1, 'PUR', 'MS2600001', '2026-12-10', '2001', 'Alpha Traders', 'Alpha Traders', '021-5550101', 1, 'Main Store', 'MS',
  200, 0, 0, 'OPEN', 0, 'admin', '20261210 11:00');

insert into ictran (brancode, vochtype, vochno, tranno, vochdate, locacode, itemcode, itemdesc, porqty, qty, qtyc, qtyp, rate, amount,
  discpct, discamnt, staxpct, staxamnt, netamnt, calccost, costqty, costrate, costamnt, stcktran, drcrtype, drcrsign,
  drqty, dramount, crqty, cramount, porno, itemremarks, batchid, iscancel)
values (1, 'POR', 'MS2600001', 1, '2026-12-01', 1, 102, 'A4 Paper Ream', 0, 10, 2, 0, 950, 9500, 0, 0, 17, 1615, 11115,
  0, 0, 0, 0, 0, 'D', 1, 0, 0, 0, 0, '', '', '', 0),
  (1, 'POR', 'MS2600001', 2, '2026-12-01', 1, 103, 'Stapler', 0, 12, 1, 2, 275, 3300, 5, 165, 0, 0, 3135,
  0, 0, 0, 0, 0, 'D', 1, 0, 0, 0, 0, '', 'urgent', '', 0),
  (1, 'PUR', 'MS2600001', 1, '2026-12-10', 1, 101, 'Ball Pen Blue', 0, 41, 3, 5, 12.50, 512.50, 10, 51, 17, 78, 539.50,
  1, 41, 13.1585, 539.50, 1, 'D', 1, 41, 539.50, 0, 0, '', '', '101_1_1_20261210110000_PURMS2600001_1', 0),
  (1, 'PUR', 'MS2600001', 2, '2026-12-10', 1, 103, 'Stapler', 0, 20, 2, 0, 275, 5500, 0, 0, 0, 0, 5500,
  1, 20, 275, 5500, 1, 'D', 1, 20, 5500, 0, 0, '', '', '103_1_1_20261210110000_PURMS2600001_2', 0);

insert into icbatchmast values
  (1, 'PUR', 'MS2600001', '2026-12-10', 1, 1, 101, '101_1_1_20261210110000_PURMS2600001_1', 41, 13.1585, 539.50, 0),
  (1, 'PUR', 'MS2600001', '2026-12-10', 2, 1, 103, '103_1_1_20261210110000_PURMS2600001_2', 20, 275, 5500, 0);

-- Net 539.50 + 5500 + 200 cartage: stock debited, vendor credited.
insert into gltran values (1, 'PUR', 'MS2600001', 1, '2026-12-10', '1101', 6239.50, 0, 0),
  (1, 'PUR', 'MS2600001', 2, '2026-12-10', '2001', 0, 6239.50, 0);
