-- The timetable data file (SQLite): dates are 'yyyy-MM-dd' text and departure times 'HH:mm' text.
-- Make it with: sqlite3 /usr/share/Jalnonia/jalnoniahotel11.0.mdb < jalnoniahotel.sql
CREATE TABLE Public_Holidays (holiday_date TEXT NOT NULL, schedule_id INTEGER NOT NULL);

-- One row a train, one column a station (named as getFieldName returns it), NULL where it does not stop.
CREATE TABLE Train_Departures (
    schedule_id INTEGER NOT NULL,
    varsitylakes TEXT, robina TEXT, nerang TEXT, helensvale TEXT, coomera TEXT, ormeau TEXT,
    beenleigh TEXT, loganlea TEXT, altandi TEXT, parkroad TEXT, southbank TEXT, southbrisbane TEXT,
    romastreet TEXT, central TEXT, fortitudevalley TEXT, bowenhills TEXT, albion TEXT,
    wooloowin TEXT, eaglejunction TEXT);

INSERT INTO Public_Holidays VALUES ('2026-12-25', 3), ('2026-12-26', 3), ('2027-01-01', 3);

-- Sample timetable: schedule 1 weekdays, 2 Saturday, 3 Sunday and holidays, 4 Friday. Each train
-- leaves Varsity Lakes at the minute of the day given by start and reaches each next station 3
-- minutes later.
INSERT INTO Train_Departures
WITH RECURSIVE service(schedule_id, first, last, every) AS (
    VALUES (1, 300, 1320, 15), (2, 360, 1320, 30), (3, 420, 1260, 30), (4, 300, 1350, 15)),
train(schedule_id, start) AS (
    SELECT schedule_id, first FROM service
    UNION ALL
    SELECT train.schedule_id, start + every FROM train JOIN service USING (schedule_id) WHERE start + every <= last)
SELECT schedule_id,
    strftime('%H:%M', (start + 0) * 60, 'unixepoch'), strftime('%H:%M', (start + 3) * 60, 'unixepoch'), strftime('%H:%M', (start + 6) * 60, 'unixepoch'),
    strftime('%H:%M', (start + 9) * 60, 'unixepoch'), strftime('%H:%M', (start + 12) * 60, 'unixepoch'), strftime('%H:%M', (start + 15) * 60, 'unixepoch'),
    strftime('%H:%M', (start + 18) * 60, 'unixepoch'), strftime('%H:%M', (start + 21) * 60, 'unixepoch'), strftime('%H:%M', (start + 24) * 60, 'unixepoch'),
    strftime('%H:%M', (start + 27) * 60, 'unixepoch'), strftime('%H:%M', (start + 30) * 60, 'unixepoch'), strftime('%H:%M', (start + 33) * 60, 'unixepoch'),
    strftime('%H:%M', (start + 36) * 60, 'unixepoch'), strftime('%H:%M', (start + 39) * 60, 'unixepoch'), strftime('%H:%M', (start + 42) * 60, 'unixepoch'),
    strftime('%H:%M', (start + 45) * 60, 'unixepoch'), strftime('%H:%M', (start + 48) * 60, 'unixepoch'), strftime('%H:%M', (start + 51) * 60, 'unixepoch'),
    strftime('%H:%M', (start + 54) * 60, 'unixepoch')
FROM train;
