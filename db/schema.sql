-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
, state integer
, statusreason integer
, msgcreatedt timestamp
, currentdesignationid integer
, startdate timestamp
);

CREATE TABLE dbo.message$actionitem (
  actionid integer
, details varchar(500)
, startdate timestamp
, enddate timestamp
, actionstatus integer
);

CREATE TABLE dbo.message_flow (
  flowid integer
, msgid integer
, remarks varchar(500)
);

CREATE TABLE dbo.bppmc_templateproposals (
  proposalid integer
, docid integer
, actionid integer
, bcpno varchar(50)
, tempno varchar(50)
, inwarddate timestamp
, deid integer
, dename varchar(100)
, eeid integer
, eename varchar(100)
, biid integer
, plotno varchar(50)
, hissano varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, ctsno varchar(50)
, finalplotno varchar(50)
, casedept varchar(20)
, casetrack varchar(20)
, areacode integer
, casetype varchar(50)
, proposaltype varchar(50)
, plotarea numeric
, revno integer
, title varchar(200)
, architecttypename varchar(100)
, architecttype integer
, architectid integer
, ownerfname varchar(100)
, ownermname varchar(100)
, ownerlname varchar(100)
, owneraddrress varchar(500)
, ownerpeth varchar(100)
, applicantname varchar(200)
, applicantaddress varchar(500)
, pahfname varchar(100)
, pahmname varchar(100)
, pahlname varchar(100)
, pahaddress varchar(500)
, pahpeth varchar(100)
, sector integer
, wardid integer
, proposalstatus integer
, proposedproject varchar(50)
, applicationtype integer
, casesubtype integer
, approvaldate timestamp
, totalfsi numeric
, proposalremarks varchar(500)
, biaecheck integer
, proposalothertype integer
, printingflag integer
, reservationid integer
, parentproposalid integer
, autodcrrunkey varchar(50)
, currentstageid integer
, propuniqueid varchar(50)
, foldername varchar(200)
, pincode1 varchar(10)
, pincode2 varchar(10)
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
, ccdate timestamp
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
);

CREATE TABLE dbo.record$location (
  locationid integer
, parentlocationid integer
, locationname varchar(100)
, locationshortname varchar(20)
);

CREATE TABLE dbo.b_mstbudgetheads (
  id integer
, parentid integer
, description varchar(200)
, sortid integer
);

CREATE TABLE dbo.b_proposalchallans (
  challanid integer
, proposalid integer
, challanno varchar(50)
, challandate timestamp
, challantype integer
, totalamountbysystem numeric
, totalamountbyauthority numeric
, challanstatus integer
, paymentstatus integer
, paymentmode varchar(20)
);

CREATE TABLE dbo.b_proposalchallanheads (
  challanid integer
, budgetid integer
, amountbysystem numeric
, amountbyauthority numeric
);

CREATE TABLE dbo.b_proposalchallanreceipt (
  challanid integer
, paymentdate timestamp
);

CREATE TABLE dbo.mst_proposalmaster (
  id integer
, enumtype integer
, enumid integer
, name varchar(100)
);

CREATE TABLE dbo.b_projectdetails (
  proposalid integer
, docid integer
, title varchar(200)
, revisionno integer
, tempno varchar(50)
, fileno varchar(50)
, proposaldate timestamp
, approvedon timestamp
, createdofficeid integer
, locationid integer
, developername varchar(200)
, developeraddress varchar(500)
, ownername varchar(200)
, owneraddress varchar(500)
, parentproposalid integer
, applicantid integer
, applicationtype integer
, casetype integer
, projecttype integer
);

CREATE TABLE dbo.b_sanctionplots (
  proposalid integer
, plotid integer
, plotno varchar(50)
, plotuse varchar(100)
, plotsubuse integer
, grossplotarea numeric
, netplotarea numeric
, netplotarea_plus_addition numeric
, average_plotwidth numeric
, average_plotdepth numeric
, internal_roadarea numeric
, excess_coverage numeric
, excess_tenement numeric
, clubhouse_area numeric
, slum_tdrarea numeric
, amenity_tdrarea numeric
, amenity_area numeric
, openspace_area numeric
, existing_structurearea numeric
, surrendered_area numeric
, temporaryconstarea numeric
, extrafsi numeric
, additionalfsi numeric
, substructure_no integer
, substructure_area numeric
, podium numeric
, indunit_no integer
, readyrecknorrate numeric
, ischeckby integer
, isthereanybasement integer
, radarodacolumn numeric
, radarodabasement numeric
, balanceplotarea numeric
, excess_balacony numeric
, totalcoverage numeric
, scrutinydate timestamp
);

CREATE TABLE dbo.b_sanctionbuildings (
  plotid integer
, buildingid integer
, name varchar(100)
, frontmargin numeric
, rearmargin numeric
, side1margin numeric
, side2margin numeric
, buildingheight numeric
, resi_fsi numeric
, comm_fsi numeric
, ind_fsi numeric
, prof_off numeric
, special_fsi numeric
);

CREATE TABLE dbo.b_sanctionbuildinguse (
  buildingid integer
, buildinguseid integer
, buildinguse varchar(100)
, buildingsubuse varchar(100)
, fsi numeric
);

CREATE TABLE dbo.b_sanctionfloors (
  buildinguseid integer
, buildingid integer
, floorid integer
, floorname varchar(50)
, slabarea numeric
, noofunits integer
);

CREATE TABLE dbo.message_flow_target (
  flowid integer
, msgid integer
, targetid integer
, sentdate timestamp
);

CREATE TABLE dbo.message$document (
  docid integer
, remarks varchar(500)
, ischeckedout integer
);

CREATE TABLE dbo.person (
  personid integer
, name varchar(200)
, designid integer
, postid integer
, deptid integer
);

CREATE TABLE dbo.designation (
  designationid integer
, designationname varchar(100)
);

CREATE TABLE dbo.bp_proposal_annexurea1 (
  proposalid integer
, subdivisionlayoutdate timestamp
);

CREATE TABLE dbo.bp_proposal_annexurea2 (
  proposalid integer
, depthofinnerchowk numeric
);

CREATE TABLE dbo.bp_proposal_status (
  proposalid integer
, dwgsubstatus integer
, dwgremark varchar(500)
, docreceivedate timestamp
, docsubstatus integer
, sitesubstatus integer
, sanctionstatus integer
);

CREATE TABLE dbo.bp_colony_plots (
  plotid varchar(50)
, plotname varchar(100)
);

CREATE TABLE dbo.bp_colonymaster (
  colonyid integer
, colonyname varchar(100)
);

CREATE TABLE dbo.b_colony_plots (
  proposalid integer
);

CREATE TABLE dbo.bp_sanctiondetails (
  proposalid integer
, ccno varchar(50)
, ccdate timestamp
);

CREATE TABLE dbo.bppmc_plintcertificate (
  proposalid integer
);

CREATE TABLE dbo.mst_postarea (
  locationid integer
, postid integer
);

CREATE TABLE dbo.mst_post (
  id integer
);

-- Views (plain tables).
CREATE TABLE dbo.vw_recordlocation (
  locationid integer
, locationname varchar(100)
, locationshortname varchar(20)
);

CREATE TABLE dbo.vw_efficiency (
  area integer
, bcpno varchar(50)
, dename varchar(100)
, eename varchar(100)
, deid integer
, eeid integer
, casetrack varchar(20)
, casedept varchar(20)
, proposaltype varchar(50)
, totalcasesapproved integer
, timetakenforapproval integer
, timetakenforapprovalincholiday integer
, holidays integer
, approveddate timestamp
, proposalinwarddate timestamp
, sanctiondate timestamp
);

CREATE TABLE dbo.vw_pivotrevenuereport (
  challanid integer
, bcpno varchar(50)
, fileno varchar(50)
, challanno varchar(50)
, challandate timestamp
, challantype integer
, proposaltype varchar(50)
, inwarddate timestamp
, proposaldate timestamp
, totalamountbysystem numeric
, paymentstatus integer
, paymentdate timestamp
, "scrutiny fee" numeric
, "development charges" numeric
);

CREATE TABLE dbo.vw_pivotrevenuereportwithparent (
  challanid integer
, bcpno varchar(50)
, fileno varchar(50)
, challanno varchar(50)
, challandate timestamp
, challantype integer
, proposaltype varchar(50)
, inwarddate timestamp
, proposaldate timestamp
, totalamountbysystem numeric
, paymentstatus integer
, paymentdate timestamp
, "scrutiny fee" numeric
, "development charges" numeric
);

CREATE TABLE dbo.vw_areapendency (
  areacode integer
, targetpostid integer
, casetype varchar(50)
, inwarddate timestamp
, totalinward integer
, dcrcellpending integer
, inprocess integer
, planapprove integer
, approved integer
, rejectedbybi integer
, rejectedbydcrcell integer
);

CREATE TABLE dbo.vw_areapendencypcc (
  areacode integer
, targetpostid integer
, casetype varchar(50)
, inwarddate timestamp
, totalinward integer
, inprocess integer
, rejected integer
, approved integer
);

CREATE TABLE dbo.vw_areapendencyocc (
  areacode integer
, targetpostid integer
, casetype varchar(50)
, inwarddate timestamp
, totalinward integer
, inprocess integer
, rejected integer
, approved integer
);

-- Functions.
-- getHoliday: the number of holidays between the two dates, whichever comes first.
CREATE FUNCTION dbo.getholiday(timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.record$holiday
  WHERE holidaydate::date BETWEEN least($1, $2)::date AND greatest($1, $2)::date $$;

-- isWorkingDay: the date itself, or the first day after it that is no holiday.
CREATE FUNCTION dbo.isworkingday(timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(d) FROM generate_series($1, $1 + interval '366 days', interval '1 day') d
  WHERE NOT EXISTS (SELECT 1 FROM dbo.record$holiday h WHERE h.holidaydate::date = d::date) $$;

-- Proposal lookups: a proposal id names a BPPMC_TemplateProposals row or a B_ProjectDetails row.
CREATE FUNCTION dbo.getcasetype(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT casetype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1)
                , (SELECT casetype::text FROM dbo.b_projectdetails WHERE proposalid = $1 LIMIT 1)) $$;

CREATE FUNCTION dbo.getproposaltype(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT proposaltype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

CREATE FUNCTION dbo.getproposedproject(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT proposedproject FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

CREATE FUNCTION dbo.getapplicationtype(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT applicationtype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1)
                , (SELECT applicationtype FROM dbo.b_projectdetails WHERE proposalid = $1 LIMIT 1))::text $$;

CREATE FUNCTION dbo.getprojecttype(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT projecttype::text FROM dbo.b_projectdetails WHERE proposalid = $1 LIMIT 1 $$;

-- The status of the proposal (of its message where the proposal holds none), as the reports name it.
CREATE FUNCTION dbo.getproposalstatus(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT CASE coalesce((SELECT proposalstatus FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1)
                     , (SELECT m.state FROM dbo.b_projectdetails p JOIN dbo.message m ON m.msgid = p.docid WHERE p.proposalid = $1 LIMIT 1))
    WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 3 THEN 'Approved' END $$;

-- The property's plot numbers: survey, CTS, gut, hissa and tika numbers, or the sanctioned plots.
CREATE FUNCTION dbo.getpropertyaddress(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT concat_ws(', ', nullif(plotno, ''), nullif(finalplotno, ''), nullif(ctsno, ''), nullif(gutno, ''), nullif(hissano, ''), nullif(tikano, ''))
                   FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1)
                , (SELECT string_agg(plotno, ', ' ORDER BY plotid) FROM dbo.b_sanctionplots WHERE proposalid = $1)) $$;

CREATE FUNCTION dbo.getchallantype(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT challantype FROM dbo.b_proposalchallans WHERE challanid = $1 LIMIT 1 $$;

-- Sanctioned buildings: proposal > plots > buildings > building uses > floors.
CREATE FUNCTION dbo.getplotuse(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT plotuse FROM dbo.b_sanctionplots WHERE plotid = $1 LIMIT 1 $$;

CREATE FUNCTION dbo.getbuildinguse(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT buildinguse FROM dbo.b_sanctionbuildinguse WHERE buildinguseid = $1 LIMIT 1 $$;

CREATE FUNCTION dbo.buildingfsi(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(u.fsi) FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid WHERE p.proposalid = $1 $$;

CREATE FUNCTION dbo.getmaxbuldheight(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT max(b.buildingheight) FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid WHERE p.proposalid = $1 $$;

CREATE FUNCTION dbo.getnooffloorscount(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(f.floorid)::int FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid JOIN dbo.b_sanctionfloors f ON f.buildinguseid = u.buildinguseid
  WHERE p.proposalid = $1 $$;

-- getNoOfFloors is text: its callers compare it with '0' and put text in its place.
CREATE FUNCTION dbo.getnooffloors(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT nullif(dbo.getnooffloorscount($1), 0)::text $$;

CREATE FUNCTION dbo.getflatscount(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT sum(f.noofunits)::int FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid JOIN dbo.b_sanctionfloors f ON f.buildinguseid = u.buildinguseid
  WHERE p.proposalid = $1 $$;

CREATE FUNCTION dbo.getnoofflats(integer) RETURNS integer LANGUAGE sql STABLE AS 'SELECT dbo.getflatscount($1)';

CREATE FUNCTION dbo.getflatdetail(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT sum(noofunits)::int FROM dbo.b_sanctionfloors WHERE floorid = $1 $$;

CREATE FUNCTION dbo.getfloorarea(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(f.slabarea) FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid JOIN dbo.b_sanctionfloors f ON f.buildinguseid = u.buildinguseid
  WHERE p.proposalid = $1 $$;

-- MyFunc: the paid authority amounts per budget head and kind of proposal, in six periods given as
-- (from, to) date pairs; Amount is their sum over the six periods, BudgetHead the parent head.
CREATE FUNCTION dbo.myfunc(text, text, text, text, text, text, text, text, text, text, text, text)
RETURNS TABLE(budgetid integer, description varchar, amount numeric, monthyear1 numeric, monthyear2 numeric, monthyear3 numeric
            , monthyear4 numeric, monthyear5 numeric, monthyear6 numeric, budgethead varchar, projecttype integer, casetype integer, applicationtype integer)
LANGUAGE sql STABLE AS $$
  SELECT a.id, a.description, sum(x.amt)
       , sum(x.amt) FILTER (WHERE x.n = 1), sum(x.amt) FILTER (WHERE x.n = 2), sum(x.amt) FILTER (WHERE x.n = 3)
       , sum(x.amt) FILTER (WHERE x.n = 4), sum(x.amt) FILTER (WHERE x.n = 5), sum(x.amt) FILTER (WHERE x.n = 6)
       , coalesce(h.description, a.description), d.projecttype, d.casetype, d.applicationtype
  FROM dbo.b_proposalchallanheads ch
  JOIN dbo.b_mstbudgetheads a ON a.id = ch.budgetid
  LEFT JOIN dbo.b_mstbudgetheads h ON h.id = a.parentid
  JOIN dbo.b_proposalchallans c ON c.challanid = ch.challanid AND c.paymentstatus = 1
  JOIN dbo.b_proposalchallanreceipt r ON r.challanid = c.challanid
  LEFT JOIN dbo.b_projectdetails d ON d.proposalid = c.proposalid
  CROSS JOIN LATERAL (SELECT ch.amountbyauthority AS amt, CASE
      WHEN r.paymentdate::date BETWEEN $1::date AND $2::date THEN 1 WHEN r.paymentdate::date BETWEEN $3::date AND $4::date THEN 2
      WHEN r.paymentdate::date BETWEEN $5::date AND $6::date THEN 3 WHEN r.paymentdate::date BETWEEN $7::date AND $8::date THEN 4
      WHEN r.paymentdate::date BETWEEN $9::date AND $10::date THEN 5 WHEN r.paymentdate::date BETWEEN $11::date AND $12::date THEN 6 END AS n) x
  WHERE x.n IS NOT NULL
  GROUP BY a.id, a.description, h.description, d.projecttype, d.casetype, d.applicationtype $$;

-- MyFuncForYear: as MyFunc, each period widened to the whole years from its from-date to its to-date.
CREATE FUNCTION dbo.myfuncforyear(text, text, text, text, text, text, text, text, text, text, text, text)
RETURNS TABLE(budgetid integer, description varchar, amount numeric, monthyear1 numeric, monthyear2 numeric, monthyear3 numeric
            , monthyear4 numeric, monthyear5 numeric, monthyear6 numeric, budgethead varchar, projecttype integer, casetype integer, applicationtype integer)
LANGUAGE sql STABLE AS $$
  SELECT * FROM dbo.myfunc(
      date_trunc('year', $1::date)::date::text, (date_trunc('year', $2::date) + interval '1 year - 1 day')::date::text
    , date_trunc('year', $3::date)::date::text, (date_trunc('year', $4::date) + interval '1 year - 1 day')::date::text
    , date_trunc('year', $5::date)::date::text, (date_trunc('year', $6::date) + interval '1 year - 1 day')::date::text
    , date_trunc('year', $7::date)::date::text, (date_trunc('year', $8::date) + interval '1 year - 1 day')::date::text
    , date_trunc('year', $9::date)::date::text, (date_trunc('year', $10::date) + interval '1 year - 1 day')::date::text
    , date_trunc('year', $11::date)::date::text, (date_trunc('year', $12::date) + interval '1 year - 1 day')::date::text) $$;
