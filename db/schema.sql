-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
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
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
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

-- Functions.
-- getHoliday: the number of holidays between the two dates, whichever comes first.
CREATE FUNCTION dbo.getholiday(timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.record$holiday
  WHERE holidaydate::date BETWEEN least($1, $2)::date AND greatest($1, $2)::date $$;

-- isWorkingDay: the date itself, or the first day after it that is no holiday.
CREATE FUNCTION dbo.isworkingday(timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(d) FROM generate_series($1, $1 + interval '366 days', interval '1 day') d
  WHERE NOT EXISTS (SELECT 1 FROM dbo.record$holiday h WHERE h.holidaydate::date = d::date) $$;
