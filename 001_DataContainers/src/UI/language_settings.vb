Imports System.Xml.Serialization
Imports System.Windows.Media.Imaging


Namespace UI


    ''' <summary>
    ''' Every piece of interface text is a string field with an English default. A language set that
    ''' leaves an entry out still shows the English wording. XmlSerializer builds this object
    ''' through the parameterless constructor, so the field initializers run first. It then
    ''' overwrites only the elements present in the file. Each public read-write property becomes an
    ''' XML element with the property's name, so renaming a property stops saved language files from
    ''' filling that entry.
    ''' </summary>
    <Serializable> Public Class language_settings : Inherits PropertyChange : Implements ICloneable

        ' flag
        ' header
        ' BitmapSource  = flag image source ... do not save 
        ' added methods to handle loading ... use setImageSource ...
        ' add baseline default language
        Private _flag As String = "GBR"
        ''' <summary>
        ''' Built from flag by setImageSource and never read from saved data. Right after loading
        ''' from XML this stays Nothing until setImageSource runs. Held as Object so that the class
        ''' also loads where WPF's PresentationCore is absent (the tests under Mono).
        ''' </summary>
        <XmlIgnore> Private _flagSource As Object

        ''' <summary>
        ''' Language name shown to the user. It comes from the two-argument constructor or from the
        ''' saved file, and is saved as the header element.
        ''' </summary>
        Private _header As String = "English"

        ' actual language data will be defined by this structure
        ' null value would be a blank string with the exception of repaint
        Private _status_modify As String = "is set to modify"
        ''' <summary>
        ''' Like the other status defaults, this one is lowercase and has no closing full stop. Any
        ''' punctuation a translation needs has to be written into the entry itself. This class adds
        ''' nothing before or after a stored string, so the text is shown exactly as a language file
        ''' supplies it.
        ''' </summary>
        Private _status_save_settings As String = "settings have been saved"
        ''' <summary>
        ''' The default starts with a verb and has no subject, so it reads as a sentence only once
        ''' something is placed in front of it. A translation has to stay a trailing fragment of the
        ''' same kind, because this class supplies no subject and no space before it.
        ''' </summary>
        Private _status_sim_running As String = "is now running"
        ''' <summary>
        ''' The three dots at the end are three ordinary full-stop characters, stored as written. A
        ''' translation may use a single ellipsis character instead. Nothing here measures, trims or
        ''' compares the text, so either form is kept exactly as given.
        ''' </summary>
        Private _status_sim_initializing As String = "simulation initializing..."

        ''' <summary>
        ''' Display words for boolean values only. Nothing in this class parses them, so a
        ''' translation can change them freely.
        ''' </summary>
        Private _base_true As String = "true"
        ''' <summary>
        ''' Partner of _base_true. The two are separate elements, so a saved file that supplies only
        ''' one of them leaves the other at its English default. Nothing in this class checks that
        ''' the pair match in language or in letter case.
        ''' </summary>
        Private _base_false As String = "false"

        ''' <summary>
        ''' Lowercase, while the three button defaults after it use title case, and the class never
        ''' changes letter case. Each of the five help_dash_ defaults ends by telling the user to
        ''' press the Modify button. A new wording here leaves those help texts naming the old word
        ''' until they are edited as well.
        ''' </summary>
        Private _button_modify As String = "modify"
        ''' <summary>
        ''' Stored text only; setting this entry saves nothing. The tooltip for the same button is
        ''' _tt_savesettings, which is its own element. A language file can translate one and leave
        ''' the other in English.
        ''' </summary>
        Private _button_save_settings As String = "Save Settings"
        ''' <summary>
        ''' help_config_acft_aircraft and help_config_acft_repaint both name this button as Save
        ''' Repaints inside their own text. If a translation renames the label here without editing
        ''' those two entries, the help describes a button wording the user no longer sees.
        ''' </summary>
        Private _button_save_repaints As String = "Save Repaints"
        ''' <summary>
        ''' help_sim_setup_time tells the user to use the Start Simulation button, so this label and
        ''' that help text need matching wording in a translation. The tooltip for the same control
        ''' is _tt_sim_setup_startsim, held separately.
        ''' </summary>
        Private _button_start_sim As String = "Start Simulation"

        ''' <summary>
        ''' help_sim_setup_traffic names a Remove button in its own prose, and _tt_sim_setup_remove
        ''' holds the tooltip for it. All three are separate elements, so keeping them in agreement
        ''' is left to whoever writes the language file.
        ''' </summary>
        Private _button_remove As String = "remove"
        ''' <summary>
        ''' The leading plus sign and the space after it belong to the stored text; no code adds
        ''' them. The matching tooltip is _tt_sim_setup_only, and the list this button feeds is
        ''' headed by _sim_setup_traffic_limit_only_header.
        ''' </summary>
        Private _button_only As String = "+ only"
        ''' <summary>
        ''' Counterpart of _button_only, with the same leading plus sign. Its tooltip is
        ''' _tt_sim_setup_not and its list header is _sim_setup_traffic_limit_not_header.
        ''' help_sim_setup_traffic refers to the pair as Only or Not in its own wording.
        ''' </summary>
        Private _button_not As String = "+ not"
        ''' <summary>
        ''' The default wording differs from the entry name: it reads Assign Aircraft.
        ''' help_config_acft_aircraft quotes those exact words when it tells the user which button
        ''' to press, so both entries change together in a translation.
        ''' </summary>
        Private _button_assign_repaint As String = "Assign Aircraft"

        ''' <summary>
        ''' A bare one-word label with no context in this class. Other entries use the same English
        ''' word inside longer phrases, but each is saved under its own element and can take a
        ''' different form in another language.
        ''' </summary>
        Private _button_save As String = "save"
        ''' <summary>
        ''' help_config_install tells the user to click the SET button for the main directory. That
        ''' capitalised word sits inside the help string and is not filled from this entry, so a
        ''' translation has to change both by hand.
        ''' </summary>
        Private _button_set As String = "set"
        ''' <summary>
        ''' help_config_install refers to the CHANGE button twice: once for choosing the aircraft
        ''' directory and once for the case of a zero aircraft count. Both mentions are plain text
        ''' in that help string and do not follow a change made here.
        ''' </summary>
        Private _button_change As String = "change"
        ''' <summary>
        ''' Lowercase like the other short button words around it. No other entry refers to this one
        ''' by name, so it can be translated on its own without touching any help text.
        ''' </summary>
        Private _button_preview As String = "preview"


        ''' <summary>
        ''' Checkbox label whose explanation sits in _tt_config_acft_once. The label has no token,
        ''' while that tooltip ends with {fs}, so only the tooltip has to keep a token in
        ''' translation.
        ''' </summary>
        Private _checkbox_once As String = "use once"

        ''' <summary>
        ''' The six window words from hide to restore are short labels. Four of them have longer
        ''' tooltip forms in the _tt_window_ entries. Those write the application's name as plain
        ''' text rather than through a token, so a change of name means editing those four defaults.
        ''' </summary>
        Private _window_hide As String = "hide"
        Private _window_expand As String = "expand"
        Private _window_close As String = "close"
        ''' <summary>
        ''' Checkbox text for turning the instructions off. _config_chk_popup describes hiding the
        ''' map and statistics instructions from the configuration screen. The two are stored apart,
        ''' and nothing here requires them to share wording.
        ''' </summary>
        Private _window_no_instructions As String = "do not show instructions in the future"
        ''' <summary>
        ''' Title wording for the help area. Each help_ default carries its own title as the text
        ''' before its first {lf}{lf}, so changing this entry alters none of those titles.
        ''' </summary>
        Private _window_help As String = "Help and Instructions"
        Private _window_restore As String = "restore"

        ''' <summary>
        ''' Title paired with _popup_map. Unlike the help_ texts, the map popup body starts straight
        ''' with its first sentence and has no title before its first {lf}{lf}. This entry is
        ''' therefore the only heading that text has.
        ''' </summary>
        Private _popup_map_header As String = "Flight Map Instructions"
        ''' <summary>
        ''' {lf} tokens split this text into paragraphs, and two in a row leave a blank line. This
        ''' class stores them as written and never turns them into line breaks, so a translation has
        ''' to keep each token exactly.
        ''' </summary>
        Private _popup_map As String = "The flight map displays the simulated traffic based on the current configuration and limits.{lf}{lf}To navigate around the map, right-click to recenter the map and use the mouse wheel for zoom.{lf}{lf}To display the flight plan for a specific aircraft, left-click the desired aircraft icon.{lf}{lf}Informational tooltips will be displayed when the mouse is over an object."
        ''' <summary>
        ''' Title paired with _popup_stats, in the same arrangement as the map popup: the heading is
        ''' its own element and the body carries no title.
        ''' </summary>
        Private _popup_stats_header As String = "Statistics Instructions"
        ''' <summary>
        ''' If each {lf} is shown as a line break, this default gives five paragraphs. It holds four
        ''' {lf}{lf} pairs: after the sentence on intervals, after the country zoom sentence, after
        ''' the airline list sentence and after the airport sentence. Losing one token in a
        ''' translation runs two paragraphs together.
        ''' </summary>
        Private _popup_stats As String = "The Statistics screen displays information about the currently active airline databases, the information can be viewed by full week, daily, or hourly intervals.{lf}{lf}Statistics can be viewed by country, airline, or airport.  To select a country, right-click on a country on the map.  A second right-click will zoom in on the country.{lf}{lf}Airline selection is available with the list in the top right corner.{lf}{lf}Airports are selected by right-clicking on any displayed airport.{lf}{lf}To navigate around the map, left-click and drag to recenter the map and use the mouse wheel for zoom."

        ''' <summary>
        ''' Lowercase with a closing full stop, so it reads as the end of a longer line rather than
        ''' a sentence of its own. No year or holder name is stored in this entry or added by this
        ''' class.
        ''' </summary>
        Private _rights_reserved As String = "all rights reserved."

        ' days of the week in short form
        Private _day_mon As String = "mon"
        ''' <summary>
        ''' Each short day default is three lowercase letters. A translation may use any length.
        ''' Nothing here cuts or pads these words, so longer forms have to fit wherever they are
        ''' shown.
        ''' </summary>
        Private _day_tue As String = "tue"
        Private _day_wed As String = "wed"
        Private _day_thu As String = "thu"
        Private _day_fri As String = "fri"
        Private _day_sat As String = "sat"
        ''' <summary>
        ''' Sunday is declared last in both the short and the full runs, after Monday through
        ''' Saturday. That is declaration order only. The class holds no day numbers and maps none
        ''' of these words to a calendar or to DayOfWeek.
        ''' </summary>
        Private _day_sun As String = "sun"
        ' days of the week full form
        Private _day_mon_full As String = "Monday"
        ''' <summary>
        ''' Full day names are capitalised while the short ones are not. All fourteen day entries
        ''' are separate elements, so a file can translate the full names and leave the short ones
        ''' in English, or the reverse.
        ''' </summary>
        Private _day_tue_full As String = "Tuesday"
        Private _day_wed_full As String = "Wednesday"
        Private _day_thu_full As String = "Thursday"
        Private _day_fri_full As String = "Friday"
        Private _day_sat_full As String = "Saturday"
        Private _day_sun_full As String = "Sunday"

        ' tabs
        Private _tabs_dashboard As String = "Dashboard"
        ''' <summary>
        ''' Top-level tab label. The three tabs_simulation_ entries after it share its prefix but
        ''' are independent strings. No code here joins a parent tab name to a child tab name.
        ''' </summary>
        Private _tabs_simulation As String = "Simulation"
        ''' <summary>
        ''' Lowercase, like the other sub-tab defaults under simulation and configuration, while the
        ''' top-level tab names are capitalised. The difference lives in the text itself; the class
        ''' applies no casing rule.
        ''' </summary>
        Private _tabs_simulation_setup As String = "setup"
        Private _tabs_simulation_map As String = "flight map"
        Private _tabs_simulation_board As String = "status board"
        Private _tabs_statistics As String = "Statistics"
        ''' <summary>
        ''' Top-level label for the four configuration sub-tabs that follow. Their defaults are
        ''' short lowercase words, one of them the abbreviation flt sim with a space in it.
        ''' </summary>
        Private _tabs_configuration As String = "Configuration"
        Private _tabs_configuration_aircraft As String = "aircraft"
        Private _tabs_configuration_fltsim As String = "flt sim"
        Private _tabs_configuration_traffic As String = "traffic"
        ''' <summary>
        ''' Last of the configuration sub-tab names. help_config_install and
        ''' help_config_install_simselect describe this part of the interface in their own text,
        ''' separate from this label.
        ''' </summary>
        Private _tabs_configuration_installs As String = "installs"

        ' dashboard
        Private _dash_web_title As String = "Welcome to"
        ''' <summary>
        ''' Covers the same idea as _config_acft_activesim_header and
        ''' _config_installs_activesim_header, but with different default wording. All three are
        ''' independent elements and can be translated differently.
        ''' </summary>
        Private _dash_activesim_header As String = "Current Active Flight Simulator"
        Private _dash_fleet_header As String = "Active Airline Assignments"
        ''' <summary>
        ''' The three fleet lines are lowercase phrases with no figure in them. This class holds no
        ''' counts and inserts no number, so a translation has to read correctly next to a number
        ''' placed outside this text.
        ''' </summary>
        Private _dash_fleet_total As String = "total active combinations"
        Private _dash_fleet_assigned As String = "aircraft repaints assignments"
        ''' <summary>
        ''' The generic aircraft is named in plain words inside this default. No token stands for
        ''' that name, so a translation writes it out itself and keeps it unchanged if the name
        ''' should stay the same.
        ''' </summary>
        Private _dash_fleet_generic As String = "aircraft using generic Daedalus"
        Private _dash_simsetting_header As String = "Simulator Settings"
        ''' <summary>
        ''' {fs} is stored as a literal token, here and in the other entries below that carry it.
        ''' This class never fills it in, so translated text must keep the token unchanged and in
        ''' its braces.
        ''' </summary>
        Private _dash_simsetting_uselimit As String = "use limits in {fs}"
        ''' <summary>
        ''' The equipment, airline and airport words in the next three entries follow this label.
        ''' They are separate elements with their own defaults, independent of the same words stored
        ''' under sim_setup_traffic_limit_.
        ''' </summary>
        Private _dash_simsetting_limitby As String = "limit by setting"
        Private _dash_simsetting_equipment As String = "equipment"
        ''' <summary>
        ''' The word airline is the default of at least four entries: this one,
        ''' _sim_setup_traffic_limit_airline, _sim_board_airline and _config_fltsim_tail_airline.
        ''' Each is its own element, so a language that needs a different grammatical form in each
        ''' place can supply one.
        ''' </summary>
        Private _dash_simsetting_airline As String = "airline"
        Private _dash_simsetting_airport As String = "airport"
        ''' <summary>
        ''' In English the two limit modes differ only in their first word, exclude or include. Each
        ''' is stored as a whole phrase, so a translation never has to build one out of a shared
        ''' part.
        ''' </summary>
        Private _dash_simsetting_exclude As String = "exclude all except"
        Private _dash_simsetting_include As String = "include all except"
        ''' <summary>
        ''' Here {fs} opens the text, before the word Settings. A translation may move the token to
        ''' wherever the grammar needs it, but it has to stay whole and inside its braces to remain
        ''' the same token.
        ''' </summary>
        Private _dash_fltsim_header As String = "{fs} Settings"
        ''' <summary>
        ''' Same default as _config_fltsim_density_airline. The dashboard and the configuration
        ''' screen each read their own element, so a file that translates only one of them leaves
        ''' the other in English.
        ''' </summary>
        Private _dash_fltsim_airline As String = "airline density"
        Private _dash_fltsim_genav As String = "general aviation density"
        ''' <summary>
        ''' Same default as _config_fltsim_contrail_length, and a separate element in the same way
        ''' as the density labels above.
        ''' </summary>
        Private _dash_fltsim_contrail As String = "contrail length"
        Private _dash_fltsim_color As String = "label color"
        Private _dash_fltsim_interval As String = "label interval"
        Private _dash_fltsim_active As String = "active labels"
        Private _dash_spawn_header As String = "Aircraft Spawn Settings"
        ''' <summary>
        ''' Same default as _config_traffic_spawn_framerate. The four dash_spawn_ labels cover the
        ''' same settings as the four config_traffic_spawn_ labels, in the same order. From the
        ''' altitude label on, their English wordings differ.
        ''' </summary>
        Private _dash_spawn_framerate As String = "target frame rate"
        Private _dash_spawn_alt As String = "max altitude for ground spawn"
        Private _dash_spawn_dist As String = "max distance for ground spawn"
        Private _dash_spawn_max As String = "max aircraft to spawn"
        ''' <summary>
        ''' Header above the split sentence held in the next two entries.
        ''' </summary>
        Private _dash_db_header As String = "Active Traffic Databases"
        ''' <summary>
        ''' The sentence is split across this entry and the next. A translation has to be divided
        ''' into two pieces that still read correctly in that order.
        ''' </summary>
        Private _dash_db_instruction_1 As String = "The default"
        ''' <summary>
        ''' The first half ends with no trailing space and this half starts with no leading one. Any
        ''' gap between the two halves has to come from wherever they are placed side by side, not
        ''' from this class.
        ''' </summary>
        Private _dash_db_instruction_2 As String = "database is always active"

        ' simulation setup
        Private _sim_setup_time_header As String = "Simulation Starting Time"
        ''' <summary>
        ''' A full sentence with a closing full stop, unlike most labels in this section. Mouse
        ''' wheel use is only described here; this class handles no input and checks none of the
        ''' values the text talks about.
        ''' </summary>
        Private _sim_setup_time_instruction As String = "Mouse wheel scroll to select a starting day and time for the simulation."
        ''' <summary>
        ''' Header for the time format choice. Its checkbox text is the next entry, and
        ''' help_sim_setup_timeoption explains the same choice at length. The three are separate
        ''' elements.
        ''' </summary>
        Private _sim_setup_24_header As String = "Display Time Option"
        Private _sim_setup_24_checkbox As String = "display status board and flight map times in 24 hour format"
        Private _sim_setup_location_header As String = "Flight Map Starting Location"
        ''' <summary>
        ''' Sentence-style instruction. The word for the list itself is the separate
        ''' _sim_setup_location_select entry, so the two can be translated to match or not.
        ''' </summary>
        Private _sim_setup_location_instruction As String = "Select a starting location from the provided list."
        Private _sim_setup_location_select As String = "select"
        Private _sim_setup_drawing_header As String = "Flight Map Drawing Presets"
        ''' <summary>
        ''' In this literal, &amp;#x0a; is six plain characters, not a line break, and this class
        ''' turns it into nothing else. XmlSerializer escapes the ampersand when saving, so the same
        ''' six characters come back on reload. A language file holding an unescaped &amp;#x0a; is
        ''' decoded by the XML reader into a real line-feed character instead.
        ''' </summary>
        Private _sim_setup_drawing_instruction As String = "Flight Map drawing presets can be selected from the options available below.&#x0a;&#x0a;Check option to display on start of the Flight Map."
        ''' <summary>
        ''' These four drawing entries match the count "4" written into _help_sim_setup_presets.
        ''' Adding or dropping one means that help text needs the same change.
        ''' </summary>
        Private _sim_setup_drawing_night As String = "sunlight and night shadow"
        Private _sim_setup_drawing_border As String = "international and internal borders"
        ''' <summary>
        ''' _tt_sim_setup_airport and help_sim_setup_presets describe this same option in their own
        ''' words. Each is stored separately, so renaming the option here changes neither of them.
        ''' </summary>
        Private _sim_setup_drawing_airport As String = "airport location symbols"
        Private _sim_setup_drawing_labels As String = "airport and geography labels"
        ''' <summary>
        ''' Header. The instruction in the next entry has no closing full stop in its default,
        ''' unlike the location instruction, because punctuation belongs to each stored string.
        ''' </summary>
        Private _sim_setup_traffic_header As String = "Traffic Display Settings"
        Private _sim_setup_traffic_instruction As String = "Options for display of traffic on the Flight Map"
        Private _sim_setup_traffic_route_header As String = "Flight Route Type"
        ''' <summary>
        ''' Checkbox word for domestic routes. help_sim_setup_traffic defines domestic and
        ''' international in its own text, which is held apart from these two labels.
        ''' </summary>
        Private _sim_setup_traffic_route_domestic As String = "display domestic flights"
        Private _sim_setup_traffic_route_international As String = "display international flights"
        Private _sim_setup_traffic_limit_header As String = "Traffic Display Limits"
        ''' <summary>
        ''' equipment is also the default of _dash_simsetting_equipment and
        ''' _config_acft_ai_equipment. Each is a separate element, so all three can be translated
        ''' alone.
        ''' </summary>
        Private _sim_setup_traffic_limit_equipment As String = "equipment"
        Private _sim_setup_traffic_limit_airline As String = "airline"
        Private _sim_setup_traffic_limit_airport As String = "airport"
        ''' <summary>
        ''' Carries {fs} in the middle of the sentence. _dash_simsetting_uselimit holds a shorter
        ''' default for the same setting that leaves out the words about the user interface; the two
        ''' are independent.
        ''' </summary>
        Private _sim_setup_traffic_limit_insim As String = "use limits in {fs} and user interface"
        ''' <summary>
        ''' The only and not headers pair with the + only and + not buttons. Their defaults are
        ''' whole phrases, so a translation does not have to reuse the button words.
        ''' </summary>
        Private _sim_setup_traffic_limit_only_header As String = "only display limited traffic"
        Private _sim_setup_traffic_limit_not_header As String = "display all traffic except limits"
        ' status board settings
        Private _sim_setup_sb_header As String = "Status Board Initial Settings"
        ''' <summary>
        ''' Label for the airport search on the status board setup. The placeholder text shown
        ''' inside search boxes is the separate _searchfor entry.
        ''' </summary>
        Private _sim_setup_sb_find As String = "find"
        Private _sim_setup_sb_type As String = "board type"
        ''' <summary>
        ''' Plural nouns here, departures and arrivals, while the board uses departing and arriving.
        ''' The two pairs are independent entries, so a language can use different forms on the
        ''' setup screen and on the board.
        ''' </summary>
        Private _sim_setup_sb_dep As String = "departures"
        Private _sim_setup_sb_arr As String = "arrivals"

        ' simulation screens 
        Private _sim_map_simulating As String = "simulating"
        ''' <summary>
        ''' Same default word as _sim_board_aircraft. Each is a separate element and can be
        ''' translated differently.
        ''' </summary>
        Private _sim_map_aircraft As String = "aircraft"
        Private _sim_map_drawing As String = "drawing"
        ''' <summary>
        ''' Both toggle: and jump to: end with a colon that is part of the stored text. Nothing
        ''' splits or matches on it, so a translation may keep it, move it or drop it.
        ''' </summary>
        Private _sim_map_toggle As String = "toggle:"
        Private _sim_map_jump As String = "jump to:"

        ' board
        Private _sim_board_airline As String = "airline"
        ''' <summary>
        ''' Column heading on the board. help_sim_board_board describes sorting by clicking the
        ''' column headers, but no sorting is done in this class.
        ''' </summary>
        Private _sim_board_flight As String = "flight"
        Private _sim_board_destination As String = "destination"
        Private _sim_board_origin As String = "origin"
        Private _sim_board_aircraft As String = "aircraft"
        ''' <summary>
        ''' Participle forms for the board's two directions. The noun forms used on the setup screen
        ''' are _sim_setup_sb_dep and _sim_setup_sb_arr.
        ''' </summary>
        Private _sim_board_departing As String = "departing"
        Private _sim_board_arriving As String = "arriving"
        Private _sim_board_status As String = "status"
        ''' <summary>
        ''' Labels only; no flight count or total is held or formatted in this class.
        ''' help_sim_board_count explains in prose how those counts relate to flight status.
        ''' </summary>
        Private _sim_board_count As String = "flight count"
        Private _sim_board_total As String = "total"
        ''' <summary>
        ''' Five flight status words for the board. Each is translated on its own, so a language set
        ''' can leave any of them in English.
        ''' </summary>
        Private _sim_board_status_ontime As String = "on time"
        Private _sim_board_status_gate As String = "at gate"
        Private _sim_board_status_delayed As String = "delayed"
        Private _sim_board_status_boarding As String = "boarding"
        ''' <summary>
        ''' Last of the five status words. The class holds no table linking these words to flight
        ''' states, so a sixth status needs a new field, a property, a Clone line and a saved
        ''' element of its own.
        ''' </summary>
        Private _sim_board_status_departed As String = "departed"

        ' statistics
        Private _stats_view_type As String = "view statistics:"
        ''' <summary>
        ''' The three view choices follow the stats_view_type prompt. Their tooltips are
        ''' _tt_stats_hourly, _tt_stats_daily and _tt_stats_weekly, stored separately.
        ''' </summary>
        Private _stats_view_hourly As String = "hourly"
        Private _stats_view_daily As String = "daily"
        Private _stats_view_weekly As String = "weekly"
        Private _stats_view_airline As String = "view airline:"
        Private _stats_weekly_percent As String = "Weekly Flight Percentages"
        Private _stats_daily_totals As String = "Daily Flight Totals"
        ''' <summary>
        ''' Ends in a colon. The name of the source is not part of this entry and is not supplied
        ''' here.
        ''' </summary>
        Private _stats_data_source As String = "Data Source:"
        Private _stats_domestic As String = "domestic"
        Private _stats_international As String = "international"
        ''' <summary>
        ''' A fragment that reads after a figure. This class adds no number and no percent sign, so
        ''' a translation has to make sense with a value placed in front of it from outside.
        ''' </summary>
        Private _stats_worldwide_flights As String = "of worldwide flights"
        Private _stats_number_of_domestic As String = "number of domestic flights"
        Private _stats_number_of_international As String = "number of international flights"
        Private _stats_number_of_airport As String = "number of airports in selection"
        Private _stats_number_of_airline As String = "number of airlines in selection"
        Private _stats_number_of_aircraft As String = "number of aircraft in selection"
        ''' <summary>
        ''' carrier and operator here share their defaults with _config_acft_ai_carrier and
        ''' _config_acft_ai_operator. The statistics and configuration screens each read their own
        ''' elements.
        ''' </summary>
        Private _stats_carrier As String = "carrier"
        Private _stats_operator As String = "operator"
        ''' <summary>
        ''' A fragment with nothing after it in the default. The name that would complete it is not
        ''' stored in this class.
        ''' </summary>
        Private _stats_operatedby As String = "operated by"

        ' config main screen
        Private _config_chk_popup As String = "hide flight and statistic map instructions"
        ''' <summary>
        ''' Checkbox wording only. Nothing in this class hides tooltips; the tt_ entries are stored
        ''' the same way whatever this checkbox says.
        ''' </summary>
        Private _config_chk_tooltip As String = "hide interface tooltips"

        ' config aircraft tab
        Private _config_acft_activesim_header As String = "Flight Simulator Selection"
        ''' <summary>
        ''' The capital AI in the default is part of the text. Some other defaults, such as
        ''' _config_acft_fs_only, write it in lowercase, because casing is set entry by entry.
        ''' </summary>
        Private _config_acft_ai_header As String = "Scheduled AI Traffic Aircraft Selection"
        Private _config_acft_ai_equipment As String = "equipment"
        Private _config_acft_ai_carrier As String = "carrier"
        Private _config_acft_ai_operator As String = "operator"
        Private _config_acft_fs_header As String = "Available Aircraft Selection"
        ''' <summary>
        ''' Lowercase ai here, and the tooltip for the same checkbox, _tt_config_acft_only, words
        ''' the idea differently again. The two texts are separate elements.
        ''' </summary>
        Private _config_acft_fs_only As String = "display ai only"
        Private _config_acft_fs_manufacturer As String = "manufacturer"
        Private _config_acft_fs_type As String = "airframe type"
        Private _config_acft_fs_variation As String = "variation"
        Private _config_acft_repaint_header As String = "Assigned Flight Simulator Aircraft"
        ''' <summary>
        ''' Two spaces separate the sentences in this default, as in many longer texts in the class.
        ''' Spaces inside the text are kept as stored and come back unchanged from a saved file.
        ''' </summary>
        Private _config_acft_repaint_instruction As String = "Adjust option for the assignment of repaints for the selected airline and aircraft combination.  Remove assigned repaint with the available button."
        Private _config_acft_sortby As String = "Sort by"

        ' config fltsim tab
        Private _config_fltsim_density_header As String = "AI Traffic Density"
        ''' <summary>
        ''' A single {lf} here, not a pair. If tokens are shown as line breaks, the first sentence
        ''' sits directly above the rest with no blank line between them, unlike the paragraph
        ''' breaks in the popups and help texts.
        ''' </summary>
        Private _config_fltsim_density_instruction As String = "AI traffic density in {fs}.{lf}Globally set the traffic density for airline or general aviation traffic types spawned by"
        Private _config_fltsim_density_airline As String = "airline density"
        ''' <summary>
        ''' Same default as _config_fltsim_density_genav_label. The (pct) in brackets is plain text,
        ''' not a format placeholder; this class inserts no number anywhere.
        ''' </summary>
        Private _config_fltsim_density_airline_label As String = "percentage of total (pct)"
        Private _config_fltsim_density_genav As String = "gen av density"
        Private _config_fltsim_density_genav_label As String = "percentage of total (pct)"
        Private _config_fltsim_contrail_header As String = "Aircraft Contrail Length"
        ''' <summary>
        ''' Same layout as the density instruction: {fs}, a full stop, then a single {lf} before the
        ''' second sentence.
        ''' </summary>
        Private _config_fltsim_contrail_instruction As String = "Contral length for all flights in {fs}.{lf}Longer contrails require a more powerful computer to handle the increased resources."
        Private _config_fltsim_contrail_length As String = "contrail length"
        ''' <summary>
        ''' The unit in brackets, secs, is words only. The contrail length value itself is not held
        ''' in this class.
        ''' </summary>
        Private _config_fltsim_contrail_length_label As String = "seconds behind aircraft (secs)"
        Private _config_fltsim_tail_header As String = "AI Aircraft Tail Numbers"
        Private _config_fltsim_tail_instruction As String = "Modify rules for automated tail number generation."
        Private _config_fltsim_tail_airline As String = "airline"
        Private _config_fltsim_tail_selected As String = "selected airline:"
        ''' <summary>
        ''' Ends with a colon, like _config_fltsim_tail_selected before it. What follows the colon
        ''' on screen is not stored here.
        ''' </summary>
        Private _config_fltsim_tail_country As String = "country code:"
        ''' <summary>
        ''' Only the word rule is stored. The characters listed beside the default are not enforced
        ''' by this class, and no tail rule is validated anywhere in it.
        ''' </summary>
        Private _config_fltsim_tail_rule As String = "rule" '0 1 2 3 4 5 6 7 8 9 A B C D E F G H I J K L M N O P Q R S T U V W X Y Z -
        Private _config_fltsim_label_header As String = "Aircraft Label Options"
        ''' <summary>
        ''' The default ends with {fs} and no closing full stop, so in a translation the token may
        ''' end the sentence or sit inside it.
        ''' </summary>
        Private _config_fltsim_label_instruction As String = "Select the information that is displayed above AI and user aircraft in {fs}"
        ''' <summary>
        ''' The ten option names from Aircraft Manufacturer to Flight Plan are in title case. The
        ''' shorter lbl_ forms at the end of the class cover the same ten items in lowercase.
        ''' </summary>
        Private _config_fltsim_label_manufacturer As String = "Aircraft Manufacturer"
        Private _config_fltsim_label_type As String = "Aircraft Model Type"
        Private _config_fltsim_label_tail As String = "Tail Number"
        Private _config_fltsim_label_distance As String = "Distance"
        Private _config_fltsim_label_altitude As String = "Altitude"
        Private _config_fltsim_label_airspeed As String = "Airspeed"
        Private _config_fltsim_label_heading As String = "Heading"
        Private _config_fltsim_label_callsign As String = "Callsign"
        ''' <summary>
        ''' A combined option, separate from the plain Callsign one. This class does not build it
        ''' from the two shorter entries, so each holds its full text.
        ''' </summary>
        Private _config_fltsim_label_fltnum As String = "Callsign and Flight Number"
        Private _config_fltsim_label_plan As String = "Flight Plan"
        ''' <summary>
        ''' The two show options apply to AI aircraft and to the user's own aircraft. Their tooltips
        ''' are _tt_config_fs_label_ai and _tt_config_fs_label_own.
        ''' </summary>
        Private _config_fltsim_label_ai As String = "Show AI Aircraft Labels"
        Private _config_fltsim_label_own As String = "Show Own Aircraft Labels"
        ''' <summary>
        ''' Ends in a colon. The eight colour names that follow are the choices offered after it.
        ''' </summary>
        Private _config_fltsim_label_color As String = "label color:"
        ''' <summary>
        ''' First of eight colour names, from dark blue to white. None is mapped to a colour value
        ''' in this class, so translating them changes only the words shown.
        ''' </summary>
        Private _config_fltsim_label_color_dblue As String = "dark blue"
        Private _config_fltsim_label_color_lblue As String = "light blue"
        Private _config_fltsim_label_color_green As String = "green"
        Private _config_fltsim_label_color_red As String = "red"
        Private _config_fltsim_label_color_maroon As String = "maroon"
        Private _config_fltsim_label_color_orange As String = "orange"
        Private _config_fltsim_label_color_yellow As String = "yellow"
        Private _config_fltsim_label_color_white As String = "white"
        ''' <summary>
        ''' Ends in a colon. The next entry, second, is singular in the default, and this class does
        ''' not make it plural for any number.
        ''' </summary>
        Private _config_fltsim_label_delay As String = "cycle delay:"
        Private _config_fltsim_label_second As String = "second"

        ' config traffic tab
        Private _config_traffic_key_header As String = "Shortcut Key Assignments"
        ''' <summary>
        ''' The default holds {fs} twice, once in each sentence. A translation has to keep both
        ''' tokens and the single {lf} between the sentences.
        ''' </summary>
        Private _config_traffic_key_instruction As String = "Enter new shortcut key assignments for use within {fs}.{lf}Assignments will only become active the next time {fs} is started."
        Private _config_traffic_key_toggle As String = "toggle on/off"
        Private _config_traffic_key_approach As String = "clear approaching aircraft"
        Private _config_traffic_key_reset As String = "reset"
        Private _config_traffic_key_increase As String = "increase traffic density"
        ''' <summary>
        ''' The element name is config_traffic_key_descrease, spelled exactly like the property. A
        ''' saved file has to use that spelling for this entry to load; any other spelling is
        ''' skipped and the default stays.
        ''' </summary>
        Private _config_traffic_key_descrease As String = "decrease traffic density"
        Private _config_traffic_spawn_header As String = "Traffic Generation Options"
        ''' <summary>
        ''' The default says that zero turns the feature off. _tt_config_traffic_slider_framerate
        ''' and help_config_traffic_spawn repeat that point in their own text, and nothing in this
        ''' class applies it.
        ''' </summary>
        Private _config_traffic_spawn_instruction As String = "Adjust settings used for aircraft spawning within {fs}.{lf}Setting frame rate to zero turns off the feature."
        Private _config_traffic_spawn_framerate As String = "target frame rate"
        ''' <summary>
        ''' Each _label entry in this block puts a unit abbreviation in brackets: fps, ft, nm. They
        ''' are words only; no value is converted or formatted here.
        ''' </summary>
        Private _config_traffic_spawn_framerate_label As String = "frames per second (fps)"
        Private _config_traffic_spawn_altitude As String = "max altitude ground aircraft visible"
        Private _config_traffic_spawn_altitude_label As String = "altitude feet (ft)"
        Private _config_traffic_spawn_distance As String = "distance to spawn ground aircraft"
        Private _config_traffic_spawn_distance_label As String = "nautical miles (nm)"
        Private _config_traffic_spawn_max As String = "maximum aircraft to spawn"
        Private _config_traffic_spawn_max_label As String = "number of aircraft"
        ''' <summary>
        ''' Header above the instruction in the next entry, which holds the {title} token besides
        ''' {fs} and {lf}.
        ''' </summary>
        Private _config_traffic_db_header As String = "Addon Flight Schedule Activation"
        ''' <summary>
        ''' Besides {fs} and {lf}, this text carries a {title} token. It is stored as written here,
        ''' like the other tokens, and a translation has to keep it.
        ''' </summary>
        Private _config_traffic_db_instruction As String = "Check the schedules you would like to use within {fs}.{lf}{lf}A sample addon schedule is provided with {title} with two flights included.  These two flights are a Boeing 747-400 departing London Heathrow (LHR) at 14:30 on monday and arriving at New York Kennedy (JFK) at 17:20, and a return flight from JFK at 18:35 arriving at LHR on tuesday at 6:30."

        ' config installs tab
        Private _config_installs_activesim_header As String = "Flight Simulator Selection"
        ''' <summary>
        ''' The sentence is split across this entry and _config_installs_activesim_instruction_2. A
        ''' translation has to break at a point where both halves still read in order.
        ''' </summary>
        Private _config_installs_activesim_instruction_1 As String = "Change the active"
        ''' <summary>
        ''' Second half of the installs sentence. The first half ends with no trailing space and
        ''' this one starts with none, so the gap between them comes from wherever they are placed.
        ''' </summary>
        Private _config_installs_activesim_instruction_2 As String = "flight simulator target with the provided list, update paths to installed simulators below."
        ''' <summary>
        ''' This entry and _config_installs_associated are sentence fragments, not whole labels. A
        ''' translation has to keep each as a piece that can stand beside other text.
        ''' </summary>
        Private _config_installs_directory As String = "Directory settings for"
        Private _config_installs_associated As String = "and associated aircraft"
        ''' <summary>
        ''' main directory and aircraft folder are the two path labels. help_config_install calls
        ''' them Main Directory and Aircraft Directory, so the help wording already differs and is
        ''' independent of these.
        ''' </summary>
        Private _config_installs_main_directory As String = "main directory"
        Private _config_installs_aircraft_directory As String = "aircraft folder"
        ''' <summary>
        ''' Label for an aircraft count. The count itself is not held here; help_config_install
        ''' explains in prose what a count of zero means.
        ''' </summary>
        Private _config_installs_aircraft_available As String = "aircraft available"

        ' tooltips
        Private _searchfor As String = "search for..." ' 20 char limit
        ''' <summary>
        ''' Tooltip for search boxes. The placeholder shown inside the box is the separate
        ''' _searchfor entry.
        ''' </summary>
        Private _tt_search As String = "Enter item to search for"
        Private _tt_select As String = "Select an item from the list"
        Private _tt_savesettings As String = "Click to save current settings"
        ''' <summary>
        ''' Tooltip for the language selector. It is itself one of the translated entries, held the
        ''' same way as every other.
        ''' </summary>
        Private _tt_language As String = "Select the language for the user interface"

        ' dashboard 
        Private _tt_dash_simselect As String = "Select your version of flight simulator for settings modification"
        ''' <summary>
        ''' This first dashboard tooltip starts with Select, and the five after it start with Click
        ''' to modify. No shared prefix exists in code, so each stores its full wording.
        ''' </summary>
        Private _tt_dash_fleet As String = "Click to modify repaints for AI aircraft"
        Private _tt_dash_limit As String = "Click to modify traffic display limits"
        ''' <summary>
        ''' {fs} sits mid-sentence in a tooltip. The same rule applies here as in the longer texts:
        ''' the token has to stay whole and inside its braces.
        ''' </summary>
        Private _tt_dash_fs As String = "Click to modify {fs} settings"
        Private _tt_dash_spawn As String = "Click to modify AI aircraft spawn settings"
        Private _tt_dash_db As String = "Click to modify selected addon schedule selections"

        ' sim setup screen
        Private _tt_sim_setup_day As String = "Mouse wheel scroll to select the day to simulate"
        ''' <summary>
        ''' The hour and minute tooltips speak of zulu time, while the day tooltip does not. No
        ''' clock or time zone is handled in this class.
        ''' </summary>
        Private _tt_sim_setup_hour As String = "Mouse wheel scroll to select the zulu hour to simulate"
        Private _tt_sim_setup_minute As String = "Mouse wheel scroll to select the zulu minute to simulate"
        Private _tt_sim_setup_24hour As String = "Select to display times on map and status board in 24 hour format"
        Private _tt_sim_setup_location As String = "Select starting location for the flight map"
        ''' <summary>
        ''' The four drawing tooltips, night to labels, follow the same order as the four
        ''' sim_setup_drawing_ labels.
        ''' </summary>
        Private _tt_sim_setup_night As String = "Select to show the sunlight and night shadow on the flight map"
        Private _tt_sim_setup_border As String = "Select to display international and internal borders on the flight map"
        Private _tt_sim_setup_airport As String = "Select to display airport symbols on the flight map"
        Private _tt_sim_setup_labels As String = "Select to display airport and information labels on the flight map"
        Private _tt_sim_setup_domestic As String = "Select to show domestic airline routes"
        Private _tt_sim_setup_international As String = "Select to show international airline routes"
        ''' <summary>
        ''' The remove, only and not tooltips pair with _button_remove, _button_only and
        ''' _button_not.
        ''' </summary>
        Private _tt_sim_setup_remove As String = "Click to remove the selected item from the limiting lists"
        Private _tt_sim_setup_only As String = "Click to add the selected item to the display only limiting list"
        Private _tt_sim_setup_not As String = "Click to add the selected item to the do not display limiting list"
        ''' <summary>
        ''' {fs} ends this tooltip. _tt_sim_setup_limitonly and _tt_sim_setup_limitnot after it
        ''' carry no token.
        ''' </summary>
        Private _tt_sim_setup_uselimit As String = "Select to use the configured limits within {fs}"
        Private _tt_sim_setup_limitonly As String = "Select to display only the configured limits"
        Private _tt_sim_setup_limitnot As String = "Select to display all except the configured limits"
        ''' <summary>
        ''' The departure and arrival tooltips pair with the dep and arr labels on the setup screen.
        ''' </summary>
        Private _tt_sim_setup_departure As String = "Select to set the status board to display departing flights"
        Private _tt_sim_setup_arrival As String = "Select to set the status board to display arriving flights"
        Private _tt_sim_setup_startsim As String = "Click to begin simulating AI aircraft"

        ' statistics
        Private _tt_stats_hourly As String = "Select to view statistics by each hour"
        ''' <summary>
        ''' The three statistics tooltips match the view choices. _tt_stats_weekly speaks of a
        ''' complete week, while the view choice just says weekly; the wordings are independent.
        ''' </summary>
        Private _tt_stats_daily As String = "Select to view statistics by each day"
        Private _tt_stats_weekly As String = "Select to view statistics for a complete week"
        Private _tt_stats_airline As String = "Select the desired airline from the list"

        ' configuration
        Private _tt_config_acft_simselect As String = "Select the version of flight simulator you would like to modify"
        ''' <summary>
        ''' Tooltip for the checkbox labelled by _config_acft_fs_only. The two use different wording
        ''' and are stored apart.
        ''' </summary>
        Private _tt_config_acft_only As String = "Check to view only ai type aircraft"
        Private _tt_config_acft_equipment As String = "Sort the available selections by aircraft type"
        Private _tt_config_acft_airline As String = "Sort the available selections by airlines"
        ''' <summary>
        ''' Tooltip for the button labelled by _button_assign_repaint.
        ''' </summary>
        Private _tt_config_acft_assign As String = "Click to assign the selected aircraft to the repaints list"
        Private _tt_config_acft_remove As String = "Click to remove this aircraft from the assigned aircraft list"
        ''' <summary>
        ''' The percentage rule behind this slider is explained in help_config_acft_repaint. Nothing
        ''' here checks any percentage.
        ''' </summary>
        Private _tt_config_acft_slider As String = "Select percentage of flights that will use this aircraft"
        Private _tt_config_acft_saverepaint As String = "Click to save all repaint configuration settings"
        Private _tt_config_acft_once As String = "Use this aircraft only one time in {fs}"
        ''' <summary>
        ''' {fs} ends this tooltip, with no full stop after it.
        ''' </summary>
        Private _tt_config_fs_density_slider As String = "Select the desired percentage of airline flights in {fs}"
        Private _tt_config_fs_contrail_slider As String = "Select the desired percentage of general aviation flights in {fs}"
        Private _tt_config_fs_tail_save As String = "Click to save changes to the tail number rules"
        ''' <summary>
        ''' Tooltip for entering a tail rule. The rule syntax is explained only in
        ''' help_config_fs_tail.
        ''' </summary>
        Private _tt_config_fs_rule As String = "Enter a new rule for this tail number"
        ''' <summary>
        ''' The twelve label tooltips from manufacturer to own run in the same order as the twelve
        ''' config_fltsim_label_ names from Aircraft Manufacturer to Show Own Aircraft Labels.
        ''' </summary>
        Private _tt_config_fs_label_manufacturer As String = "Select to display the aircraft manufacturer"
        Private _tt_config_fs_label_type As String = "Select to display the airframe type"
        Private _tt_config_fs_label_tail As String = "Select to display the AI aircraft tail number"
        Private _tt_config_fs_label_dist As String = "Select to display the distance to the AI aircraft"
        Private _tt_config_fs_label_alt As String = "Select to display the altitude of the AI aircraft"
        Private _tt_config_fs_label_speed As String = "Select to display the airspeed of the AI aircraft"
        Private _tt_config_fs_label_heading As String = "Select to display the AI aircraft's current heading"
        Private _tt_config_fs_label_callsign As String = "Select to display the callsign of the AI aircraft"
        Private _tt_config_fs_label_fltnum As String = "Select to display the callsign and flight number of the AI aircraft"
        Private _tt_config_fs_label_plan As String = "Select to display the route of the aircraft"
        Private _tt_config_fs_label_ai As String = "Select to display labels above AI aircraft"
        Private _tt_config_fs_label_own As String = "Select to display labels above your own aircraft"
        ''' <summary>
        ''' Tooltip for the colour choice whose label is _config_fltsim_label_color.
        ''' </summary>
        Private _tt_config_fs_label_color As String = "Select the color of the aircraft labels"
        ''' <summary>
        ''' Tooltip for the cycle delay whose label is _config_fltsim_label_delay.
        ''' </summary>
        Private _tt_config_fs_label_interval As String = "Select the length of delay switching between aircraft label selections"
        ''' <summary>
        ''' {fs} sits mid-sentence. This class records no key combination; the text only asks the
        ''' user for one.
        ''' </summary>
        Private _tt_config_traffic_key As String = "Highlight then press a key combination to use within {fs} for this command"
        ''' <summary>
        ''' Repeats the rule that zero disables the check, as the spawn instruction and the spawn
        ''' help also do in their own words.
        ''' </summary>
        Private _tt_config_traffic_slider_framerate As String = "Select the minimum frame rate needed to spawn AI aircraft, set to zero to disable"
        Private _tt_config_traffic_slider_alt As String = "Select the maximum altitude your aircraft can see ground AI aircraft"
        Private _tt_config_traffic_slider_dist As String = "Select the maximum distance your aircraft can see ground AI aircraft"
        Private _tt_config_traffic_slider_max As String = "Select the maximum number of AI aircraft to spawn within {fs}"
        ''' <summary>
        ''' Tooltip for the addon schedules, whose section header is _config_traffic_db_header.
        ''' </summary>
        Private _tt_config_traffic_addon As String = "Select addon schedules to include in the active simulation"
        Private _tt_config_install_set As String = "Click to select path to the main simulator directory"
        ''' <summary>
        ''' Pairs with the button labelled by _button_change.
        ''' </summary>
        Private _tt_config_install_change As String = "Click to select the path to the aircraft directory for this simulator"

        ' top bar btns
        Private _tt_window_expand As String = "Maximize Ultimate Traffic Live"
        ''' <summary>
        ''' All four window tooltips contain the application's name as plain text. A change of name
        ''' means editing each of these defaults and every language file, since no token stands for
        ''' it.
        ''' </summary>
        Private _tt_window_hide As String = "Minimize Ultimate Traffic Live"
        Private _tt_window_restore As String = "Restore Ultimate Traffic Live"
        Private _tt_window_close As String = "Close Ultimate Traffic Live"

        ' help and instructions
        Private _help_config_traffic_shortcuts As String = "Shortcut Keys{lf}{lf}Configure the shortcut keys that are used in {fs} using this section of the UI.{lf}{lf}Toggle:  Allows turning the AI aircraft on or off at any point while in {fs}.{lf}{lf}Clear Approach:  Press this key combination while on approach in {fs} to clear any aircraft that are currently assigned to this runway.  This can be convenient at extremely busy airports if other aircraft are overtaking your flight.{lf}{lf}Reset:  Force a reload of AI aircraft at anytime while flying.{lf}{lf}Increase/Decrease Density:  Adjust the density of AI aircraft within {fs}.  Current aircraft may be removed if their density setting is below the desired selection."
        ''' <summary>
        ''' Every help_ default opens with a title, then {lf}{lf}, then paragraphs. In this one each
        ''' setting is introduced as its name, a colon and two spaces, and those spaces are kept as
        ''' stored.
        ''' </summary>
        Private _help_config_traffic_spawn As String = "Traffic Generation Options{lf}{lf}Configure how AI traffic is generated within {fs}.{lf}{lf}Use the value selection sliders below to determine how AI traffic is spawned.  You have control on when traffic will and will not be generated.{lf}{lf}Frame Rate:  This value sets the minimum frame rate that {fs} must be capable of displaying before traffic is generated.  Higher values will severely limit the traffic that is generated.  Set this value to zero to remove the frame rate check when spawning AI aircraft.{lf}{lf}Maximum Altitude:  Use this setting to limit aircraft being spawned on the ground when you are at a higher cruise altitude.  Aircraft will still be spawned, but not until they are in the air.{lf}{lf}Maximum Distance:  Limit the distance, from your aircraft, that aircraft are spawned on the ground.  This setting helps maintain a higher frame rate by only spawning aircraft on the ground that are at the same airport as your aircraft.{lf}{lf}Maximum Number:  You can keep too many aircraft from being generated in {fs} by setting a maximum number in the sim at any time.  This value is useful for less capable computers.{lf}{lf}Be sure to save your settings after making any changes."
        ''' <summary>
        ''' Refers to the application by a short name in plain text, again with no token standing
        ''' for it.
        ''' </summary>
        Private _help_config_traffic_addon As String = "Addon AI Schedule Selection{lf}{lf}Control the AI schedules that are used for displaying traffic within {fs}.{lf}{lf}Community members can create and share Addon Schedules for use with utLive.  If you have downloaded and properly installed an addon schedule it will be visible in this section.  Select the schedule if you would like to use it within {fs}."
        Private _help_config_install_simselect As String = "Simulator Selection{lf}{lf}Select which version of flight simulator you would like to change settings for using the user interface.  A list of available simulators on your computer will be displayed.{lf}{lf}Select the version you would like to currently modify using the list."
        ''' <summary>
        ''' Refers to the SET and CHANGE buttons by capitalised names and to registry settings as
        ''' words only. The only file access in this class is the image path built in
        ''' setImageSource.
        ''' </summary>
        Private _help_config_install As String = "Flight Simulator Installation Directory{lf}{lf}Verify and update directory paths to your installations of flight simulator.{lf}{lf}Multiple versions of flight simulator are supported by utLive and can be managed through the use of the user interface.{lf}{lf}utLive attempts to find your installed versions of flight simulator each time it starts.  The found information is displayed on this screen.  If your registry settings are incorrect for your installation, you can modify the values that utLive uses by making changes on this screen.{lf}{lf}Main Directory:  Click the SET button to select a new path to the main directory of the desired simulator.  This is the folder where the main executable for the simulator is located.{lf}{lf}Aircraft Directory:  Press the CHANGE button to select a path to the aircraft directory used by the simulator.  This will not need to be updated if the available aircraft count shows a valid number of aircraft.  utLive attempts to automatically find this directory as a sub directory of the main simulator directory.{lf}{lf}Available Aircraft:  The number of aircraft that can be used for aircraft assignments, for this simulator, will be displayed here.  If the number is zero, utLive has not been able to find the aircraft directory and you will need to update the path using the CHANGE button."
        ''' <summary>
        ''' The default says aircraft at or below the chosen density are spawned. That rule is
        ''' described here and applied nowhere in this class.
        ''' </summary>
        Private _help_config_fs_density As String = "AI Traffic Density Settings{lf}{lf}All AI aircraft are designated with a traffic density value.  This value is used to decide if the aircraft should be displayed in {fs}.{lf}{lf}Aircraft whose density value is at or below the selected setting will be spawned in {fs}.{lf}{lf}Airline Density:  Adjust the value for displaying airline and addon schedule traffic.{lf}{lf}General Aviation Density:  Use this value to adjust the display of generated general aviation traffic within {fs}.{lf}{lf}Be sure sure to save your settings after any changes."
        ''' <summary>
        ''' The rule syntax in this text, such as A-Z for a range and 2-7:A-H for two ranges joined
        ''' by a colon, is description only. No tail rule is parsed or checked in this class.
        ''' </summary>
        Private _help_config_fs_tail As String = "Tail Number Generation Rules{lf}{lf}utLive will generate a random registration number for each aircraft that it spawns within {fs}.{lf}{lf}To change the rules used for the tail number generation, first select an airline to adjust using the provided list.  Search for the airline by entering the code or name then select it from the provided list.{lf}{lf}Up to six rules can be set for a tail number.  The rules must be one of the types listed...{lf}{lf}Single Character:  A single capital letter or number can be entered.  This will be added to the tail number exactly as entered.{lf}{lf}Range of Characters:  A range of letters or numbers can be entered by separating the starting and finishing values with a dash (-).  Example: A-Z would randomly pick a character bewteen A and Z.{lf}{lf}Multiple Range Characters:  When more than one range is desired for a character, the ranges can be separated by a colon (:).  Example: 2-7:A-H would randomly select a number between 2 and 7 OR a letter between A and H.{lf}{lf}Save any changes for use within {fs} the next time the simulator is run."
        ''' <summary>
        ''' The title is followed by a paragraph that begins with {fs}. The contrail length itself
        ''' is not stored here.
        ''' </summary>
        Private _help_config_fs_contrail As String = "Contrail Length Setup{lf}{lf}{fs} has the ability to display varying length contrails behind aircraft when appropriate.{lf}{lf}If you would like to change the length of the contrail, select a value using the slider provided.  The setting is for number of seconds that the contrail stream behind the aircraft.  This value will also be used for your aircraft.  Longer contrails require a more capable computer system."
        ''' <summary>
        ''' Three paragraphs after the title. Checkboxes and colours are mentioned only in prose;
        ''' the option names themselves are the config_fltsim_label_ entries.
        ''' </summary>
        Private _help_config_fs_labels As String = "Aircraft Information Labels{lf}{lf}Above each aircraft in {fs} information labels can be displayed, showing a variety of information and in different colors.{lf}{lf}Using the checkboxes, select which options you would like to be displayed above AI aircraft or your own aircraft while flying in {fs}.{lf}{lf}You can also select what color you would like to use for the labels as well as for how long each part of information is displayed.{lf}{lf}These settings are simulator specific and should be saved as soon as changes are made."
        Private _help_config_acft_simselect As String = "Simulator Selection{lf}{lf}Select which version of flight simulator you would like to change settings for using the user interface.  A list of available simulators on your computer will be displayed.{lf}{lf}Select the version you would like to currently modify using the list."
        ''' <summary>
        ''' Contains a worked example in plain text about narrowing the lists. It is not linked to
        ''' any aircraft or airline data in this class.
        ''' </summary>
        Private _help_config_acft_schedule As String = "AI Schedule Aircraft Selection{lf}{lf}Modify the aircraft and repaints assigned to a specific schedule combination.{lf}{lf}Select which combination of aircraft type and airline information to modify using the provided lists.  These lists will limit themselves based on the selection of the list above them.  Example: Selecting Boeing 737-400 in the equipment list will only show airlines that fly that specific aircraft in the list below.{lf}{lf}To aid in finding combinations, you can elect to sort the initial list by equipment type or airline using the sort option."
        ''' <summary>
        ''' Quotes both the Assign Aircraft and the Save Repaints button labels, so a translation of
        ''' those labels needs matching changes here.
        ''' </summary>
        Private _help_config_acft_aircraft As String = "AI Aircraft Assignment{lf}{lf}Modify the aircraft and repaints assigned to a specific schedule combination.{lf}{lf}Select which installed {fs} aircraft you would like to assign using the provided lists.  These lists will limit themselves based on the selection of the list above them.{lf}{lf}Only aircraft available for use within {fs} will be selectable in these lists.{lf}{lf}Once an aircraft has be selected, press the Assign Aircraft button to add it to the list of assigned aircraft for the current AI schedule aircraft/airline combination.  When changes are made on this screen, make sure to press the Save Repaints button."
        ''' <summary>
        ''' The 100% total described here is text only. Nothing in this class checks percentages.
        ''' </summary>
        Private _help_config_acft_repaint As String = "Assigned Aircraft Usage Modifications{lf}{lf}When an aircraft is assigned to a specific aircraft and airline combination it will be used by utLive for all flights on that combination.{lf}{lf}In many cases, multiple versions of an aircraft can be assigned to the same combination.  When more than one aircraft is assigned to a combination, utLive needs to know how you would like to see the versions randomly assigned to spawned aircraft within {fs}.  You can set a percentage of flights that use the specific assignment using the slider provided.  All percentages assigned to multiple aircraft MUST add up to 100%.  utLive will not allow you save your assignments until the percentage is equal to 100.{lf}{lf}If you would like to remove an aircraft that is assigned to AI combination, click the remove button and it will be deleted.  Once removed, make sure that the percentages for remaining aircraft are correct then press the Save Repaints button."
        ''' <summary>
        ''' Refers to the Start Simulation button by its English label and describes scrolling to
        ''' pick a time. No time value is held here.
        ''' </summary>
        Private _help_sim_setup_time As String = "Simiulation Starting Time{lf}{lf}Select the time to begin simulating AI traffic within the user interface.{lf}{lf}The current time within {fs} will be used for simulation when you are flying, but to view the flight map and status board within the user interface, you need to designate the starting time.  Use your mouse to scroll through the day and time values to set a new starting time.{lf}{lf}Once a time has been selected, use the Start Simulation button to begin simulating AI traffic.{lf}{lf}You can change the time, after the simulation has begun, by scrolling to a new option.  When a new time is entered, the utLive simulator will reset and reload for the new time."
        ''' <summary>
        ''' Mentions 12 and 24 hour formats as text only. No time formatting is done in this class.
        ''' </summary>
        Private _help_sim_setup_timeoption As String = "Time Format Display{lf}{lf}Time values on the flight map and status board can be displayed in either 12 or 24 hour format.{lf}{lf}Select the checkbox to use 24 hour format, unselecting will show times in 12 hour am/pm format."
        ''' <summary>
        ''' Describes zoom levels in prose only; no map location is stored here.
        ''' </summary>
        Private _help_sim_setup_location As String = "Flight Map Starting Location{lf}{lf}Select a location for the flight map to initially center over.{lf}{lf}Select a location from the list provided.  Locations will include different levels of zoom to show the appropriate area."
        Private _help_sim_setup_presets As String = "Flight Map Drawing Options{lf}{lf}The flight map has 4 different drawing options that can be selected for display.{lf}{lf}Sunlight and Night Shadow:  Select this option to display a shadow across the flight map showing areas of the world currently in daylight or night.{lf}{lf}International and Internal Border:  Select this option to draw borders on the map.  All international borders can be displayed and larger internal borders are also rendered.{lf}{lf}Aiport Symbols:  Check to draw airport symbols on the flight map.  The symbols are color coded to show if the airport has domestic or international flights.{lf}{lf}Information and Airport Labels:  Text labels can be drawn on the flight map using this option.  The labels will adjust their position to avoid overlap.  The airport labels will display the airport code unless at the lowest level of zoom.  Map informational labels will always be displayed in English."
        ''' <summary>
        ''' Holds {fs} four times and names the Only, Not and Remove buttons in its own text. A
        ''' translation has to keep each {fs} whole and inside its braces.
        ''' </summary>
        Private _help_sim_setup_traffic As String = "Traffic Generation Limits{lf}{lf}Limits can be applied to the traffic generated by utLive.{lf}{lf}Previous versions of Ultimate Traffic only allowed limitations by airlines, utLive gives you much more control on what you want to see in the user interface and within {fs}.{lf}{lf}Route Types:  Check the route types you would like to see.  Domestic flights are those flights which depart and arrive within the same country, international routes cross into a different country.{lf}{lf}Limit Selection:  You can select limits for aircraft, airlines, or airports.  To find the correct code for the limit, use the search box and selection lists provided.  Type what you are looking for in the appropriate entry box then select the item from the provided list.  You can search via codes, names, or cities.{lf}{lf}Only or Not:  Click the button to add the selected item to the desired list.  Alternatively, you can right click on the list itself and add all available items to the desired list.{lf}{lf}Remove:  To remove an item already being used for limits, select the item from the provided list then press the Remove button.  Alternatively, right click over the limit itself and choose clear all to remove all limits.{lf}{lf}Use with {fs}:  You can use the designated limits in {fs} as well as within the user interface.  Check this option to limit traffic generation within {fs}.{lf}{lf}Limit Type:  Limiting can be done on an inclusion or exclusion basis.  You can elect to exclude all traffic except what is listed by the limit OR to include all traffic except what is listed.  Example:  Include all traffic except flights to and from KMIA."
        ''' <summary>
        ''' Nearly the same text as help_sim_board_option, with an extra closing sentence about
        ''' saving. The two are separate elements, so editing one leaves the other as it was.
        ''' </summary>
        Private _help_sim_setup_board As String = "Status Board Startup Setting{lf}{lf}Select the airport that will be used by default for the status board.{lf}{lf}You can select the airport to initially display by searching for the airport name, city, or code.  Once you have entered information the list will update to show any matches that have been found.  Select the airport you would like to designate from the list.{lf}{lf}The style of status board can also be setup on this screen.  Select between a departures or arrivals board by clicking on the desired option.{lf}{lf}These settings can be saved for the next time utLive is started."
        Private _help_sim_board_option As String = "Status Board Options{lf}{lf}Select the airport that will be used for the status board.{lf}{lf}You can select the airport to display by searching for the airport name, city, or code.  Once you have entered information the list will update to show any matches that have been found.  Select the airport you would like to designate from the list.{lf}{lf}The style of status board can also be selected.  Select between a departures or arrivals board by clicking on the desired option."
        ''' <summary>
        ''' Explains flight counts in prose; no count is computed here.
        ''' </summary>
        Private _help_sim_board_count As String = "Arriving and Departing Flight Counts{lf}{lf}Current number of aircraft arriving or departing are displayed in this section of the user interface.{lf}{lf}The flight counts are calculated by the current status of the flight and reflect the status displayed on the status board itself."
        ''' <summary>
        ''' Describes sorting by column headers. The sorting itself is not part of this class.
        ''' </summary>
        Private _help_sim_board_board As String = "Airport Arriving and Departing Status Board{lf}{lf}All flights arriving to or departing from the selected airport are displayed on the status board.{lf}{lf}The status board is designed to mimic the real world counterpart found in many airports around the world.  Information about the airline, flight number, aircraft type, destination or orgin, times, and status are displayed on the status board.{lf}{lf}Each column of information on the status board can be used to sort how the information is displayed.  Click on the header section for a column to sort by that column.{lf}{lf}A small arrow will show in the active column used for sorting the data.  This arrow will show up or down depending on the order of the sorting."
        Private _help_dash_simselect As String = "Simulator Selection{lf}{lf}Select which version of flight simulator you would like to change settings for using the user interface.  A list of available simulators on your computer will be displayed.{lf}{lf}Select the version you would like to currently modify using the list."
        ''' <summary>
        ''' Each of the five dashboard help texts from fleet to db ends with the same sentence about
        ''' the Modify button. _button_modify stores the label in lowercase, while these texts
        ''' capitalise it.
        ''' </summary>
        Private _help_dash_fleet As String = "Dashboard Fleet Information{lf}{lf}An overview of aircraft combinations and repaints is displayed in this area.{lf}{lf}To change the associated settings for this section, press the Modify button."
        Private _help_dash_limit As String = "Dashboard Traffic Limits{lf}{lf}An overview of configure traffic limits.  These limits are designated on the Simulation Setup screen.{lf}{lf}To change the associated settings for this section, press the Modify button."
        ''' <summary>
        ''' The title of this help text itself contains {fs}, so a translation has to keep the token
        ''' in the title as well as in the body.
        ''' </summary>
        Private _help_dash_fs As String = "Dashboard {fs} Settings{lf}{lf}An overview of settings specifically used within {fs} are displayed in this area.{lf}{lf}To change the associated settings for this section, press the Modify button."
        Private _help_dash_spawn As String = "Traffic Generation Overview{lf}{lf}Options selected for the generation of AI traffic are briefly displayed here.{lf}{lf}To change the associated settings for this section, press the Modify button."
        ''' <summary>
        ''' Last help text. Like the others from fleet onward, it ends with the sentence about the
        ''' Modify button.
        ''' </summary>
        Private _help_dash_db As String = "Addon Database Selections{lf}{lf}This list shows all addon schedule databases that are currently selected for use within {fs}.{lf}{lf}To change the associated settings for this section, press the Modify button."

        ' repaint assign help info
        Private _lbl_manufacturer As String = "manufacturer"
        ''' <summary>
        ''' The short word model pairs with the longer Aircraft Model Type option.
        ''' </summary>
        Private _lbl_model As String = "model"
        ''' <summary>
        ''' Two lowercase words here, against Tail Number in the option list. The two are
        ''' independent elements.
        ''' </summary>
        Private _lbl_tail As String = "tail number"
        Private _lbl_distance As String = "distance"
        Private _lbl_altitude As String = "altitude"
        Private _lbl_airspeed As String = "airspeed"
        Private _lbl_heading As String = "heading"
        Private _lbl_callsign As String = "callsign"
        ''' <summary>
        ''' flight number here, while the matching option is Callsign and Flight Number. The short
        ''' form leaves out the callsign words.
        ''' </summary>
        Private _lbl_fltnum As String = "flight number"
        ''' <summary>
        ''' Last of the ten short label words that run parallel to the label options.
        ''' </summary>
        Private _lbl_plan As String = "flight plan"

        ' class constructor
        Public Sub New()


        End Sub

        ''' <summary>
        ''' Only flag and header are set here, and every other entry keeps its English default. A
        ''' new language therefore starts fully readable and can be translated entry by entry. The
        ''' values go through the properties, so change notices are raised even though nothing can
        ''' be listening yet.
        ''' </summary>
        Public Sub New(ByVal flg As String, ByVal hdr As String)
            ' flg is stored as given, spaces included; only setImageSource trims it, when it
            ' builds the file name. No image is loaded here, so flagSource stays Nothing until
            ' setImageSource runs.
            flag = flg
            ' hdr replaces the default English. Passing Nothing stores Nothing, which
            ' XmlSerializer leaves out of a saved file, so reloading that file gives header back
            ' as English.
            header = hdr

        End Sub


        ' flag name
        Public Property flag As String
            Get
                ' Returns the code as stored. An object built with no argument and no file returns
                ' GBR, the field default, which setImageSource turns into GBR.png in the Flags
                ' folder.
                Return _flag
            End Get
            Set(ByVal value As String)
                ' Storing a new code does not reload the image. Call setImageSource afterwards, or
                ' flagSource keeps the old flag.
                _flag = value
                ' flag has no XmlIgnore, so XmlSerializer saves it as a flag element and sets it
                ' through this setter while loading, raising this notice once per file read.
                OnPropertyChanged("flag")
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps XmlSerializer away from BitmapSource, an abstract type it cannot
        ''' recreate. The image is rebuilt from flag by setImageSource instead.
        ''' </summary>
        <XmlIgnore> Public Property flagSource As BitmapSource
            Get
                ' The field receives a value only through this property's setter or through a copy
                ' made in Clone, so the conversion back to BitmapSource here finds either that
                ' type or Nothing.
                Return _flagSource
            End Get
            Set(ByVal value As BitmapSource)
                ' setImageSource fills the image through this same setter, so its notice is raised
                ' there too. Assigning Nothing clears the image.
                _flagSource = value
                ' Raising the notice lets anything bound to flagSource pick up the new image.
                OnPropertyChanged("flagSource")
            End Set
        End Property

        ''' <summary>
        ''' thePath must be an absolute folder path, because New Uri with a single string throws
        ''' UriFormatException for a relative one. The BitmapImage is created unfrozen, and WPF
        ''' objects can only be used on the thread that made them, so call this on the UI thread.
        ''' </summary>
        Public Sub setImageSource(ByVal thePath As String)
            ' Example: thePath "D:\tool" with flag "GBR " gives "D:\tool\Imagery\Flags\GBR.png".
            ' Trim drops the outer spaces for the file name only, and the stored flag keeps them.
            ' A flag of Nothing throws NullReferenceException at Trim.
            Dim filePath As String = thePath & "\Imagery\Flags\" & flag.Trim & ".png"
            ' The file name comes straight from the flag code, so every code in use needs a
            ' matching .png in the Flags folder.
            flagSource = New BitmapImage(New Uri(filePath))

        End Sub


        Public Property header As String
            Get
                ' English until the two-argument constructor or a loaded file sets it.
                Return _header
            End Get
            Set(ByVal value As String)
                ' header has no XmlIgnore, so it is saved and loaded like any other string entry,
                ' under the header element.
                _header = value
                OnPropertyChanged("header")
            End Set
        End Property


        ' object clone 
        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy starts with the English defaults from the field initializers, and the
            ' assignments below overwrite them. The clone has no listeners yet, so the notices its
            ' setters raise reach nobody.
            Dim theClone As New language_settings
            ' Copies the code only. Assigning flag neither loads nor changes an image, so the
            ' image is carried over separately below.
            theClone.flag = flag
            ' A flag image not yet loaded (Nothing, as right after XML loading until setImageSource
            ' runs) stays Nothing. BitmapSource.Clone returns an unfrozen copy, so the two objects
            ' do not share one image object; the late-bound call keeps WPF types out of this method.
            If _flagSource IsNot Nothing Then theClone._flagSource = _flagSource.Clone()
            ' header is copied after the image, but the order of these assignments makes no
            ' difference: each setter only stores its own field and raises its own notice, and
            ' none of them reads another entry.
            theClone.header = header

            ' Strings are assigned by reference, not copied. .NET strings cannot be changed in
            ' place, so a later set on either object replaces only its own reference.
            theClone.status_modify = status_modify
            theClone.status_save_settings = status_save_settings
            theClone.status_sim_running = status_sim_running
            theClone.status_sim_initializing = status_sim_initializing

            ' Each line reads the source property and writes the clone's property. Both getter and
            ' setter pass the text through unchanged, so the clone ends with exactly the text the
            ' source holds.
            theClone.base_true = base_true
            theClone.base_false = base_false

            ' An entry with no line in this method keeps its English default in the clone, even
            ' when the source was loaded from a translated file. Adding a new entry to the class
            ' therefore means adding a line here as well.
            theClone.button_modify = button_modify
            theClone.button_save_settings = button_save_settings
            theClone.button_save_repaints = button_save_repaints
            theClone.button_start_sim = button_start_sim

            ' A source value of Nothing is copied as Nothing, not swapped for the English default,
            ' because the setter stores whatever it receives.
            theClone.button_remove = button_remove
            theClone.button_only = button_only
            theClone.button_not = button_not
            theClone.button_assign_repaint = button_assign_repaint

            ' Line order follows the field groups and carries no meaning, since each assignment
            ' touches a separate field.
            theClone.button_save = button_save
            theClone.button_set = button_set
            theClone.button_change = button_change
            theClone.button_preview = button_preview
            ' checkbox_once is copied inside the button block here, while its field sits in its
            ' own group; position in this list makes no difference.
            theClone.checkbox_once = checkbox_once

            ' The window words are copied apart from their _tt_window_ tooltips, which come much
            ' later in the list.
            theClone.window_hide = window_hide
            theClone.window_expand = window_expand
            theClone.window_close = window_close
            theClone.window_no_instructions = window_no_instructions
            theClone.window_help = window_help
            theClone.window_restore = window_restore

            ' Long texts such as popup_map cost the same single assignment as a one-word label.
            theClone.popup_map_header = popup_map_header
            theClone.popup_map = popup_map
            theClone.popup_stats_header = popup_stats_header
            theClone.popup_stats = popup_stats

            theClone.rights_reserved = rights_reserved

            ' Short and full day names are copied as two runs of seven.
            theClone.day_mon = day_mon
            theClone.day_tue = day_tue
            theClone.day_wed = day_wed
            theClone.day_thu = day_thu
            theClone.day_fri = day_fri
            theClone.day_sat = day_sat
            theClone.day_sun = day_sun

            theClone.day_mon_full = day_mon_full
            theClone.day_tue_full = day_tue_full
            theClone.day_wed_full = day_wed_full
            theClone.day_thu_full = day_thu_full
            theClone.day_fri_full = day_fri_full
            theClone.day_sat_full = day_sat_full
            theClone.day_sun_full = day_sun_full

            ' The eleven tab labels, from dashboard to installs, are copied together.
            theClone.tabs_dashboard = tabs_dashboard
            theClone.tabs_simulation = tabs_simulation
            theClone.tabs_simulation_setup = tabs_simulation_setup
            theClone.tabs_simulation_map = tabs_simulation_map
            theClone.tabs_simulation_board = tabs_simulation_board
            theClone.tabs_statistics = tabs_statistics
            theClone.tabs_configuration = tabs_configuration
            theClone.tabs_configuration_aircraft = tabs_configuration_aircraft
            theClone.tabs_configuration_fltsim = tabs_configuration_fltsim
            theClone.tabs_configuration_traffic = tabs_configuration_traffic
            theClone.tabs_configuration_installs = tabs_configuration_installs

            ' Both halves of the split dashboard sentence are copied, so the clone's two halves
            ' come from the same source object.
            theClone.dash_web_title = dash_web_title
            theClone.dash_activesim_header = dash_activesim_header
            theClone.dash_fleet_header = dash_fleet_header
            theClone.dash_fleet_total = dash_fleet_total
            theClone.dash_fleet_assigned = dash_fleet_assigned
            theClone.dash_fleet_generic = dash_fleet_generic
            theClone.dash_simsetting_header = dash_simsetting_header
            theClone.dash_simsetting_uselimit = dash_simsetting_uselimit
            theClone.dash_simsetting_limitby = dash_simsetting_limitby
            theClone.dash_simsetting_equipment = dash_simsetting_equipment
            theClone.dash_simsetting_airline = dash_simsetting_airline
            theClone.dash_simsetting_airport = dash_simsetting_airport
            theClone.dash_simsetting_exclude = dash_simsetting_exclude
            theClone.dash_simsetting_include = dash_simsetting_include
            theClone.dash_fltsim_header = dash_fltsim_header
            theClone.dash_fltsim_airline = dash_fltsim_airline
            theClone.dash_fltsim_genav = dash_fltsim_genav
            theClone.dash_fltsim_contrail = dash_fltsim_contrail
            theClone.dash_fltsim_color = dash_fltsim_color
            theClone.dash_fltsim_interval = dash_fltsim_interval
            theClone.dash_fltsim_active = dash_fltsim_active
            theClone.dash_spawn_header = dash_spawn_header
            theClone.dash_spawn_framerate = dash_spawn_framerate
            theClone.dash_spawn_alt = dash_spawn_alt
            theClone.dash_spawn_dist = dash_spawn_dist
            theClone.dash_spawn_max = dash_spawn_max
            theClone.dash_db_header = dash_db_header
            theClone.dash_db_instruction_1 = dash_db_instruction_1
            theClone.dash_db_instruction_2 = dash_db_instruction_2

            ' Simulation setup labels, including the four drawing entries whose count
            ' help_sim_setup_presets repeats in its text.
            theClone.sim_setup_time_header = sim_setup_time_header
            theClone.sim_setup_time_instruction = sim_setup_time_instruction
            theClone.sim_setup_24_header = sim_setup_24_header
            theClone.sim_setup_24_checkbox = sim_setup_24_checkbox
            theClone.sim_setup_location_header = sim_setup_location_header
            theClone.sim_setup_location_instruction = sim_setup_location_instruction
            theClone.sim_setup_location_select = sim_setup_location_select
            theClone.sim_setup_drawing_header = sim_setup_drawing_header
            theClone.sim_setup_drawing_instruction = sim_setup_drawing_instruction
            theClone.sim_setup_drawing_night = sim_setup_drawing_night
            theClone.sim_setup_drawing_border = sim_setup_drawing_border
            theClone.sim_setup_drawing_airport = sim_setup_drawing_airport
            theClone.sim_setup_drawing_labels = sim_setup_drawing_labels
            theClone.sim_setup_traffic_header = sim_setup_traffic_header
            theClone.sim_setup_traffic_instruction = sim_setup_traffic_instruction
            theClone.sim_setup_traffic_route_header = sim_setup_traffic_route_header
            theClone.sim_setup_traffic_route_domestic = sim_setup_traffic_route_domestic
            theClone.sim_setup_traffic_route_international = sim_setup_traffic_route_international
            theClone.sim_setup_traffic_limit_header = sim_setup_traffic_limit_header
            theClone.sim_setup_traffic_limit_equipment = sim_setup_traffic_limit_equipment
            theClone.sim_setup_traffic_limit_airline = sim_setup_traffic_limit_airline
            theClone.sim_setup_traffic_limit_airport = sim_setup_traffic_limit_airport
            theClone.sim_setup_traffic_limit_insim = sim_setup_traffic_limit_insim
            theClone.sim_setup_traffic_limit_only_header = sim_setup_traffic_limit_only_header
            theClone.sim_setup_traffic_limit_not_header = sim_setup_traffic_limit_not_header
            ' The status board setup entries close the setup block.
            theClone.sim_setup_sb_header = sim_setup_sb_header
            theClone.sim_setup_sb_find = sim_setup_sb_find
            theClone.sim_setup_sb_type = sim_setup_sb_type
            theClone.sim_setup_sb_dep = sim_setup_sb_dep
            theClone.sim_setup_sb_arr = sim_setup_sb_arr

            ' simulator screens 
            theClone.sim_map_simulating = sim_map_simulating
            theClone.sim_map_aircraft = sim_map_aircraft
            theClone.sim_map_drawing = sim_map_drawing
            theClone.sim_map_toggle = sim_map_toggle
            theClone.sim_map_jump = sim_map_jump

            ' board
            theClone.sim_board_airline = sim_board_airline
            ' Board column headings come first, then the five status words.
            theClone.sim_board_flight = sim_board_flight
            theClone.sim_board_destination = sim_board_destination
            theClone.sim_board_origin = sim_board_origin
            theClone.sim_board_aircraft = sim_board_aircraft
            theClone.sim_board_departing = sim_board_departing
            theClone.sim_board_arriving = sim_board_arriving
            theClone.sim_board_status = sim_board_status
            theClone.sim_board_count = sim_board_count
            theClone.sim_board_total = sim_board_total
            ' The five status words are copied one by one like every other entry; there is no list
            ' to copy in a single step.
            theClone.sim_board_status_ontime = sim_board_status_ontime
            theClone.sim_board_status_gate = sim_board_status_gate
            theClone.sim_board_status_delayed = sim_board_status_delayed
            theClone.sim_board_status_boarding = sim_board_status_boarding
            theClone.sim_board_status_departed = sim_board_status_departed

            ' stats
            theClone.stats_view_type = stats_view_type
            ' The statistics block: view choices first, then headings, counts and the carrier
            ' words.
            theClone.stats_view_hourly = stats_view_hourly
            theClone.stats_view_daily = stats_view_daily
            theClone.stats_view_weekly = stats_view_weekly
            theClone.stats_view_airline = stats_view_airline
            theClone.stats_weekly_percent = stats_weekly_percent
            theClone.stats_daily_totals = stats_daily_totals
            theClone.stats_data_source = stats_data_source
            theClone.stats_domestic = stats_domestic
            theClone.stats_international = stats_international
            theClone.stats_worldwide_flights = stats_worldwide_flights
            theClone.stats_number_of_domestic = stats_number_of_domestic
            theClone.stats_number_of_international = stats_number_of_international
            theClone.stats_number_of_airport = stats_number_of_airport
            theClone.stats_number_of_airline = stats_number_of_airline
            theClone.stats_number_of_aircraft = stats_number_of_aircraft
            theClone.stats_carrier = stats_carrier
            theClone.stats_operator = stats_operator
            theClone.stats_operatedby = stats_operatedby

            ' The two configuration checkbox labels.
            theClone.config_chk_popup = config_chk_popup
            theClone.config_chk_tooltip = config_chk_tooltip

            ' The aircraft tab block, from the simulator header to the sort label.
            theClone.config_acft_activesim_header = config_acft_activesim_header
            theClone.config_acft_ai_header = config_acft_ai_header
            theClone.config_acft_ai_equipment = config_acft_ai_equipment
            theClone.config_acft_ai_carrier = config_acft_ai_carrier
            theClone.config_acft_ai_operator = config_acft_ai_operator
            theClone.config_acft_fs_header = config_acft_fs_header
            theClone.config_acft_fs_only = config_acft_fs_only
            theClone.config_acft_fs_manufacturer = config_acft_fs_manufacturer
            theClone.config_acft_fs_type = config_acft_fs_type
            theClone.config_acft_fs_variation = config_acft_fs_variation
            theClone.config_acft_repaint_header = config_acft_repaint_header
            theClone.config_acft_repaint_instruction = config_acft_repaint_instruction
            theClone.config_acft_sortby = config_acft_sortby
            ' The density entries begin the flight simulator tab block here.
            theClone.config_fltsim_density_header = config_fltsim_density_header
            theClone.config_fltsim_density_instruction = config_fltsim_density_instruction
            theClone.config_fltsim_density_airline = config_fltsim_density_airline
            theClone.config_fltsim_density_airline_label = config_fltsim_density_airline_label
            theClone.config_fltsim_density_genav = config_fltsim_density_genav
            theClone.config_fltsim_density_genav_label = config_fltsim_density_genav_label

            theClone.config_fltsim_contrail_header = config_fltsim_contrail_header
            theClone.config_fltsim_contrail_instruction = config_fltsim_contrail_instruction
            theClone.config_fltsim_contrail_length = config_fltsim_contrail_length
            theClone.config_fltsim_contrail_length_label = config_fltsim_contrail_length_label
            theClone.config_fltsim_tail_header = config_fltsim_tail_header
            theClone.config_fltsim_tail_instruction = config_fltsim_tail_instruction
            theClone.config_fltsim_tail_airline = config_fltsim_tail_airline
            theClone.config_fltsim_tail_selected = config_fltsim_tail_selected
            theClone.config_fltsim_tail_country = config_fltsim_tail_country
            ' config_fltsim_tail_rule is copied as the single word it holds; no rule data travels
            ' with it.
            theClone.config_fltsim_tail_rule = config_fltsim_tail_rule
            theClone.config_fltsim_label_header = config_fltsim_label_header
            theClone.config_fltsim_label_instruction = config_fltsim_label_instruction
            theClone.config_fltsim_label_manufacturer = config_fltsim_label_manufacturer
            theClone.config_fltsim_label_type = config_fltsim_label_type
            theClone.config_fltsim_label_tail = config_fltsim_label_tail
            theClone.config_fltsim_label_distance = config_fltsim_label_distance
            theClone.config_fltsim_label_altitude = config_fltsim_label_altitude
            theClone.config_fltsim_label_airspeed = config_fltsim_label_airspeed
            theClone.config_fltsim_label_heading = config_fltsim_label_heading
            theClone.config_fltsim_label_callsign = config_fltsim_label_callsign
            theClone.config_fltsim_label_fltnum = config_fltsim_label_fltnum
            theClone.config_fltsim_label_plan = config_fltsim_label_plan
            theClone.config_fltsim_label_ai = config_fltsim_label_ai
            theClone.config_fltsim_label_own = config_fltsim_label_own
            theClone.config_fltsim_label_color = config_fltsim_label_color
            ' The eight colour names are copied in the order they are declared.
            theClone.config_fltsim_label_color_dblue = config_fltsim_label_color_dblue
            theClone.config_fltsim_label_color_lblue = config_fltsim_label_color_lblue
            theClone.config_fltsim_label_color_green = config_fltsim_label_color_green
            theClone.config_fltsim_label_color_red = config_fltsim_label_color_red
            theClone.config_fltsim_label_color_maroon = config_fltsim_label_color_maroon
            theClone.config_fltsim_label_color_orange = config_fltsim_label_color_orange
            theClone.config_fltsim_label_color_yellow = config_fltsim_label_color_yellow
            theClone.config_fltsim_label_color_white = config_fltsim_label_color_white
            theClone.config_fltsim_label_delay = config_fltsim_label_delay
            theClone.config_fltsim_label_second = config_fltsim_label_second

            ' The traffic tab block: shortcut keys, spawn settings, then the addon schedule texts.
            theClone.config_traffic_key_header = config_traffic_key_header
            theClone.config_traffic_key_instruction = config_traffic_key_instruction
            theClone.config_traffic_key_toggle = config_traffic_key_toggle
            theClone.config_traffic_key_approach = config_traffic_key_approach
            theClone.config_traffic_key_reset = config_traffic_key_reset
            theClone.config_traffic_key_increase = config_traffic_key_increase
            ' Uses the property name exactly as spelled. A renamed property has to be renamed here
            ' too, or the project will not compile.
            theClone.config_traffic_key_descrease = config_traffic_key_descrease
            theClone.config_traffic_spawn_header = config_traffic_spawn_header
            theClone.config_traffic_spawn_instruction = config_traffic_spawn_instruction
            theClone.config_traffic_spawn_framerate = config_traffic_spawn_framerate
            theClone.config_traffic_spawn_framerate_label = config_traffic_spawn_framerate_label
            theClone.config_traffic_spawn_altitude = config_traffic_spawn_altitude
            theClone.config_traffic_spawn_altitude_label = config_traffic_spawn_altitude_label
            theClone.config_traffic_spawn_distance = config_traffic_spawn_distance
            theClone.config_traffic_spawn_distance_label = config_traffic_spawn_distance_label
            theClone.config_traffic_spawn_max = config_traffic_spawn_max
            theClone.config_traffic_spawn_max_label = config_traffic_spawn_max_label
            theClone.config_traffic_db_header = config_traffic_db_header
            ' The entry holding the {title} token is copied as it is; no token is filled in during
            ' cloning.
            theClone.config_traffic_db_instruction = config_traffic_db_instruction

            ' The installs tab block, both halves of its split sentence included.
            theClone.config_installs_activesim_header = config_installs_activesim_header
            theClone.config_installs_activesim_instruction_1 = config_installs_activesim_instruction_1
            theClone.config_installs_activesim_instruction_2 = config_installs_activesim_instruction_2
            theClone.config_installs_directory = config_installs_directory
            theClone.config_installs_associated = config_installs_associated
            theClone.config_installs_main_directory = config_installs_main_directory
            theClone.config_installs_aircraft_directory = config_installs_aircraft_directory
            theClone.config_installs_aircraft_available = config_installs_aircraft_available

            ' tooltips
            theClone.searchfor = searchfor
            ' searchfor is copied first in the tooltip block, though it is placeholder text rather
            ' than a tooltip.
            theClone.tt_search = tt_search
            theClone.tt_select = tt_select
            theClone.tt_savesettings = tt_savesettings
            theClone.tt_language = tt_language

            ' The six dashboard tooltips.
            theClone.tt_dash_simselect = tt_dash_simselect
            theClone.tt_dash_fleet = tt_dash_fleet
            theClone.tt_dash_limit = tt_dash_limit
            theClone.tt_dash_fs = tt_dash_fs
            theClone.tt_dash_spawn = tt_dash_spawn
            theClone.tt_dash_db = tt_dash_db

            ' The setup screen tooltips, copied in three runs.
            theClone.tt_sim_setup_day = tt_sim_setup_day
            theClone.tt_sim_setup_hour = tt_sim_setup_hour
            theClone.tt_sim_setup_minute = tt_sim_setup_minute
            theClone.tt_sim_setup_24hour = tt_sim_setup_24hour
            theClone.tt_sim_setup_location = tt_sim_setup_location
            theClone.tt_sim_setup_night = tt_sim_setup_night
            theClone.tt_sim_setup_border = tt_sim_setup_border
            theClone.tt_sim_setup_airport = tt_sim_setup_airport
            theClone.tt_sim_setup_labels = tt_sim_setup_labels

            theClone.tt_sim_setup_domestic = tt_sim_setup_domestic
            theClone.tt_sim_setup_international = tt_sim_setup_international
            theClone.tt_sim_setup_remove = tt_sim_setup_remove
            theClone.tt_sim_setup_only = tt_sim_setup_only
            theClone.tt_sim_setup_not = tt_sim_setup_not
            theClone.tt_sim_setup_uselimit = tt_sim_setup_uselimit
            theClone.tt_sim_setup_limitonly = tt_sim_setup_limitonly
            theClone.tt_sim_setup_limitnot = tt_sim_setup_limitnot

            theClone.tt_sim_setup_departure = tt_sim_setup_departure
            theClone.tt_sim_setup_arrival = tt_sim_setup_arrival
            theClone.tt_sim_setup_startsim = tt_sim_setup_startsim

            theClone.tt_stats_hourly = tt_stats_hourly
            theClone.tt_stats_daily = tt_stats_daily
            theClone.tt_stats_weekly = tt_stats_weekly
            theClone.tt_stats_airline = tt_stats_airline

            ' Configuration tooltips, except tt_config_acft_once, which is copied further down.
            theClone.tt_config_acft_simselect = tt_config_acft_simselect
            theClone.tt_config_acft_only = tt_config_acft_only
            theClone.tt_config_acft_equipment = tt_config_acft_equipment
            theClone.tt_config_acft_airline = tt_config_acft_airline
            theClone.tt_config_acft_assign = tt_config_acft_assign
            theClone.tt_config_acft_remove = tt_config_acft_remove
            theClone.tt_config_acft_slider = tt_config_acft_slider
            theClone.tt_config_acft_saverepaint = tt_config_acft_saverepaint
            theClone.tt_config_fs_density_slider = tt_config_fs_density_slider
            theClone.tt_config_fs_contrail_slider = tt_config_fs_contrail_slider
            theClone.tt_config_fs_tail_save = tt_config_fs_tail_save
            theClone.tt_config_fs_rule = tt_config_fs_rule
            theClone.tt_config_fs_label_manufacturer = tt_config_fs_label_manufacturer
            theClone.tt_config_fs_label_type = tt_config_fs_label_type
            theClone.tt_config_fs_label_tail = tt_config_fs_label_tail
            theClone.tt_config_fs_label_dist = tt_config_fs_label_dist
            theClone.tt_config_fs_label_alt = tt_config_fs_label_alt
            theClone.tt_config_fs_label_speed = tt_config_fs_label_speed
            theClone.tt_config_fs_label_heading = tt_config_fs_label_heading
            theClone.tt_config_fs_label_callsign = tt_config_fs_label_callsign
            theClone.tt_config_fs_label_fltnum = tt_config_fs_label_fltnum
            theClone.tt_config_fs_label_plan = tt_config_fs_label_plan
            theClone.tt_config_fs_label_ai = tt_config_fs_label_ai
            theClone.tt_config_fs_label_own = tt_config_fs_label_own
            theClone.tt_config_fs_label_color = tt_config_fs_label_color
            theClone.tt_config_fs_label_interval = tt_config_fs_label_interval
            theClone.tt_config_traffic_key = tt_config_traffic_key
            theClone.tt_config_traffic_slider_framerate = tt_config_traffic_slider_framerate
            theClone.tt_config_traffic_slider_alt = tt_config_traffic_slider_alt
            theClone.tt_config_traffic_slider_dist = tt_config_traffic_slider_dist
            theClone.tt_config_traffic_slider_max = tt_config_traffic_slider_max
            theClone.tt_config_traffic_addon = tt_config_traffic_addon
            theClone.tt_config_install_set = tt_config_install_set
            theClone.tt_config_install_change = tt_config_install_change

            ' The four window tooltips, each carrying the application name as plain text.
            theClone.tt_window_expand = tt_window_expand
            theClone.tt_window_hide = tt_window_hide
            theClone.tt_window_restore = tt_window_restore
            theClone.tt_window_close = tt_window_close

            ' tt_config_acft_once is copied here, after the window tooltips, even though its
            ' property sits among the aircraft tooltips. Position does not matter, but it is easy
            ' to miss when checking that each entry is copied.
            theClone.tt_config_acft_once = tt_config_acft_once

            ' help and instructions
            theClone.help_config_traffic_shortcuts = help_config_traffic_shortcuts
            ' The help texts, the longest strings in the class, are copied like the rest.
            theClone.help_config_traffic_spawn = help_config_traffic_spawn
            theClone.help_config_traffic_addon = help_config_traffic_addon
            theClone.help_config_install_simselect = help_config_install_simselect
            theClone.help_config_install = help_config_install
            theClone.help_config_fs_density = help_config_fs_density
            theClone.help_config_fs_tail = help_config_fs_tail
            theClone.help_config_fs_contrail = help_config_fs_contrail
            theClone.help_config_fs_labels = help_config_fs_labels
            theClone.help_config_acft_simselect = help_config_acft_simselect
            theClone.help_config_acft_schedule = help_config_acft_schedule
            theClone.help_config_acft_aircraft = help_config_acft_aircraft
            theClone.help_config_acft_repaint = help_config_acft_repaint
            theClone.help_sim_setup_time = help_sim_setup_time
            theClone.help_sim_setup_timeoption = help_sim_setup_timeoption
            theClone.help_sim_setup_location = help_sim_setup_location
            theClone.help_sim_setup_presets = help_sim_setup_presets
            theClone.help_sim_setup_traffic = help_sim_setup_traffic
            theClone.help_sim_setup_board = help_sim_setup_board
            theClone.help_sim_board_option = help_sim_board_option
            theClone.help_sim_board_count = help_sim_board_count
            theClone.help_sim_board_board = help_sim_board_board
            theClone.help_dash_simselect = help_dash_simselect
            theClone.help_dash_fleet = help_dash_fleet
            theClone.help_dash_limit = help_dash_limit
            theClone.help_dash_fs = help_dash_fs
            theClone.help_dash_spawn = help_dash_spawn
            theClone.help_dash_db = help_dash_db

            ' The ten short label words close the list.
            theClone.lbl_manufacturer = lbl_manufacturer
            theClone.lbl_model = lbl_model
            theClone.lbl_tail = lbl_tail
            theClone.lbl_distance = lbl_distance
            theClone.lbl_altitude = lbl_altitude
            theClone.lbl_airspeed = lbl_airspeed
            theClone.lbl_heading = lbl_heading
            theClone.lbl_callsign = lbl_callsign
            theClone.lbl_fltnum = lbl_fltnum
            ' Last entry copied before the clone is returned.
            theClone.lbl_plan = lbl_plan

            ' The result is typed Object to meet ICloneable, so callers cast it back to
            ' language_settings.
            Return theClone

        End Function

        ''' <summary>
        ''' Every entry from here on follows one pattern: a private field holding the English
        ''' default, and a public property that stores the value and raises a notice. The property
        ''' name is also the XML element name and the string passed to OnPropertyChanged. Keep all
        ''' three identical, or saved files stop filling the entry and bound text stops refreshing.
        ''' </summary>
        Public Property status_modify As String
            Get
                Return _status_modify
            End Get
            Set(ByVal value As String)
                _status_modify = value
                ' The notice is raised on every set, even when the value is unchanged.
                OnPropertyChanged("status_modify")
            End Set
        End Property


        ''' <summary>
        ''' While XmlSerializer loads a file, this setter runs once for each matching element, so a
        ''' file holding status_save_settings raises this notice while the object is still being
        ''' built.
        ''' </summary>
        Public Property status_save_settings As String
            Get
                Return _status_save_settings
            End Get
            Set(ByVal value As String)
                _status_save_settings = value
                OnPropertyChanged("status_save_settings")
            End Set
        End Property


        ''' <summary>
        ''' A value containing &lt; or &amp; is stored as it is. XmlSerializer escapes those
        ''' characters when saving and restores them when loading, so such text comes through a
        ''' round trip unchanged.
        ''' </summary>
        Public Property status_sim_running As String
            Get
                Return _status_sim_running
            End Get
            Set(ByVal value As String)
                _status_sim_running = value
                OnPropertyChanged("status_sim_running")
            End Set
        End Property


        ''' <summary>
        ''' An empty string and Nothing behave differently on save. An empty string is written as an
        ''' empty element and comes back empty; Nothing is left out of the file and comes back as
        ''' the English default.
        ''' </summary>
        Public Property status_sim_initializing As String
            Get
                Return _status_sim_initializing
            End Get
            Set(ByVal value As String)
                _status_sim_initializing = value
                OnPropertyChanged("status_sim_initializing")
            End Set
        End Property


        ''' <summary>
        ''' XML element names are case-sensitive, so a file element spelled Base_True does not fill
        ''' this entry. It is skipped and the default stays.
        ''' </summary>
        Public Property base_true As String
            Get
                Return _base_true
            End Get
            Set(ByVal value As String)
                _base_true = value
                OnPropertyChanged("base_true")
            End Set
        End Property


        ''' <summary>
        ''' The getter hands back the stored reference itself. Changing the text means assigning a
        ''' new string through the setter, which is also the only path that raises this entry's
        ''' notice.
        ''' </summary>
        Public Property base_false As String
            Get
                Return _base_false
            End Get
            Set(ByVal value As String)
                _base_false = value
                OnPropertyChanged("base_false")
            End Set
        End Property


        ''' <summary>
        ''' An element whose name matches no property, such as a misspelling of button_modify, is
        ''' skipped by XmlSerializer by default, and this entry keeps the value it had.
        ''' </summary>
        Public Property button_modify As String
            Get
                Return _button_modify
            End Get
            Set(ByVal value As String)
                _button_modify = value
                OnPropertyChanged("button_modify")
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts any string, including very long or multi-line text; nothing here
        ''' limits length or content.
        ''' </summary>
        Public Property button_save_settings As String
            Get
                Return _button_save_settings
            End Get
            Set(ByVal value As String)
                _button_save_settings = value
                OnPropertyChanged("button_save_settings")
            End Set
        End Property


        ''' <summary>
        ''' Setting this property changes only this object. Other language_settings objects, clones
        ''' included, keep their own text.
        ''' </summary>
        Public Property button_save_repaints As String
            Get
                Return _button_save_repaints
            End Get
            Set(ByVal value As String)
                _button_save_repaints = value
                OnPropertyChanged("button_save_repaints")
            End Set
        End Property

        Public Property button_start_sim As String
            Get
                Return _button_start_sim
            End Get
            Set(ByVal value As String)
                _button_start_sim = value
                OnPropertyChanged("button_start_sim")
            End Set
        End Property


        ''' <summary>
        ''' No trimming is applied, so a value with leading or trailing spaces keeps them in memory.
        ''' </summary>
        Public Property button_remove As String
            Get
                Return _button_remove
            End Get
            Set(ByVal value As String)
                _button_remove = value
                OnPropertyChanged("button_remove")
            End Set
        End Property

        ''' <summary>
        ''' The value is not checked for its leading plus sign; a translation without one is stored
        ''' the same way.
        ''' </summary>
        Public Property button_only As String
            Get
                Return _button_only
            End Get
            Set(ByVal value As String)
                _button_only = value
                OnPropertyChanged("button_only")
            End Set
        End Property

        Public Property button_not As String
            Get
                Return _button_not
            End Get
            Set(ByVal value As String)
                _button_not = value
                OnPropertyChanged("button_not")
            End Set
        End Property


        ''' <summary>
        ''' Property name and default differ in wording: the element is button_assign_repaint while
        ''' the English text says Assign Aircraft.
        ''' </summary>
        Public Property button_assign_repaint As String
            Get
                Return _button_assign_repaint
            End Get
            Set(ByVal value As String)
                _button_assign_repaint = value
                OnPropertyChanged("button_assign_repaint")
            End Set
        End Property


        ''' <summary>
        ''' Worked example: a file holding a button_save element with the text guardar reaches this
        ''' setter with guardar. A file without that element never calls it, so the value stays
        ''' save.
        ''' </summary>
        Public Property button_save As String
            Get
                Return _button_save
            End Get
            Set(ByVal value As String)
                _button_save = value
                OnPropertyChanged("button_save")
            End Set
        End Property

        Public Property button_set As String
            Get
                Return _button_set
            End Get
            Set(ByVal value As String)
                _button_set = value
                OnPropertyChanged("button_set")
            End Set
        End Property

        ''' <summary>
        ''' Only this entry changes here. The CHANGE wording inside help_config_install stays as
        ''' stored.
        ''' </summary>
        Public Property button_change As String
            Get
                Return _button_change
            End Get
            Set(ByVal value As String)
                _button_change = value
                OnPropertyChanged("button_change")
            End Set
        End Property

        Public Property button_preview As String
            Get
                Return _button_preview
            End Get
            Set(ByVal value As String)
                _button_preview = value
                OnPropertyChanged("button_preview")
            End Set
        End Property


        ''' <summary>
        ''' The tooltip for the same checkbox is the tt_config_acft_once property.
        ''' </summary>
        Public Property checkbox_once As String
            Get
                Return _checkbox_once
            End Get
            Set(ByVal value As String)
                _checkbox_once = value
                OnPropertyChanged("checkbox_once")
            End Set
        End Property


        Public Property window_hide As String
            Get
                Return _window_hide
            End Get
            Set(ByVal value As String)
                _window_hide = value
                OnPropertyChanged("window_hide")
            End Set
        End Property

        ''' <summary>
        ''' The tooltip for the same control is the tt_window_expand property, which is saved and
        ''' loaded under its own element.
        ''' </summary>
        Public Property window_expand As String
            Get
                Return _window_expand
            End Get
            Set(ByVal value As String)
                _window_expand = value
                OnPropertyChanged("window_expand")
            End Set
        End Property


        Public Property window_close As String
            Get
                Return _window_close
            End Get
            Set(ByVal value As String)
                _window_close = value
                OnPropertyChanged("window_close")
            End Set
        End Property


        ''' <summary>
        ''' The longest of the window entries. Its default is a whole sentence with no closing full
        ''' stop.
        ''' </summary>
        Public Property window_no_instructions As String
            Get
                Return _window_no_instructions
            End Get
            Set(ByVal value As String)
                _window_no_instructions = value
                OnPropertyChanged("window_no_instructions")
            End Set
        End Property


        Public Property window_help As String
            Get
                Return _window_help
            End Get
            Set(ByVal value As String)
                _window_help = value
                OnPropertyChanged("window_help")
            End Set
        End Property


        Public Property window_restore As String
            Get
                Return _window_restore
            End Get
            Set(ByVal value As String)
                _window_restore = value
                OnPropertyChanged("window_restore")
            End Set
        End Property


        ''' <summary>
        ''' The map popup title property; popup_map holds the body.
        ''' </summary>
        Public Property popup_map_header As String
            Get
                Return _popup_map_header
            End Get
            Set(ByVal value As String)
                _popup_map_header = value
                OnPropertyChanged("popup_map_header")
            End Set
        End Property


        ''' <summary>
        ''' Returns the text with its {lf} tokens still in place. This getter replaces nothing.
        ''' </summary>
        Public Property popup_map As String
            Get
                Return _popup_map
            End Get
            Set(ByVal value As String)
                _popup_map = value
                OnPropertyChanged("popup_map")
            End Set
        End Property

        Public Property popup_stats_header As String
            Get
                Return _popup_stats_header
            End Get
            Set(ByVal value As String)
                _popup_stats_header = value
                OnPropertyChanged("popup_stats_header")
            End Set
        End Property


        ''' <summary>
        ''' Like popup_map, returns the {lf} tokens unreplaced.
        ''' </summary>
        Public Property popup_stats As String
            Get
                Return _popup_stats
            End Get
            Set(ByVal value As String)
                _popup_stats = value
                OnPropertyChanged("popup_stats")
            End Set
        End Property


        ''' <summary>
        ''' The stored text is returned as it is; no year or name is added when it is read.
        ''' </summary>
        Public Property rights_reserved As String
            Get
                Return _rights_reserved
            End Get
            Set(ByVal value As String)
                _rights_reserved = value
                OnPropertyChanged("rights_reserved")
            End Set
        End Property


        ''' <summary>
        ''' Short day forms. Each day is its own element in saved files, so a missing one falls back
        ''' to its English default without affecting the others.
        ''' </summary>
        Public Property day_mon As String
            Get
                Return _day_mon
            End Get
            Set(ByVal value As String)
                _day_mon = value
                OnPropertyChanged("day_mon")
            End Set
        End Property

        Public Property day_tue As String
            Get
                Return _day_tue
            End Get
            Set(ByVal value As String)
                _day_tue = value
                OnPropertyChanged("day_tue")
            End Set
        End Property

        Public Property day_wed As String
            Get
                Return _day_wed
            End Get
            Set(ByVal value As String)
                _day_wed = value
                OnPropertyChanged("day_wed")
            End Set
        End Property

        Public Property day_thu As String
            Get
                Return _day_thu
            End Get
            Set(ByVal value As String)
                _day_thu = value
                OnPropertyChanged("day_thu")
            End Set
        End Property

        Public Property day_fri As String
            Get
                Return _day_fri
            End Get
            Set(ByVal value As String)
                _day_fri = value
                OnPropertyChanged("day_fri")
            End Set
        End Property

        Public Property day_sat As String
            Get
                Return _day_sat
            End Get
            Set(ByVal value As String)
                _day_sat = value
                OnPropertyChanged("day_sat")
            End Set
        End Property

        Public Property day_sun As String
            Get
                Return _day_sun
            End Get
            Set(ByVal value As String)
                _day_sun = value
                OnPropertyChanged("day_sun")
            End Set
        End Property

        ''' <summary>
        ''' The full day properties carry the _full suffix in their element names, so a file has to
        ''' use those names exactly for them to load.
        ''' </summary>
        Public Property day_mon_full As String
            Get
                Return _day_mon_full
            End Get
            Set(ByVal value As String)
                _day_mon_full = value
                OnPropertyChanged("day_mon_full")
            End Set
        End Property

        Public Property day_tue_full As String
            Get
                Return _day_tue_full
            End Get
            Set(ByVal value As String)
                _day_tue_full = value
                OnPropertyChanged("day_tue_full")
            End Set
        End Property

        Public Property day_wed_full As String
            Get
                Return _day_wed_full
            End Get
            Set(ByVal value As String)
                _day_wed_full = value
                OnPropertyChanged("day_wed_full")
            End Set
        End Property

        Public Property day_thu_full As String
            Get
                Return _day_thu_full
            End Get
            Set(ByVal value As String)
                _day_thu_full = value
                OnPropertyChanged("day_thu_full")
            End Set
        End Property

        Public Property day_fri_full As String
            Get
                Return _day_fri_full
            End Get
            Set(ByVal value As String)
                _day_fri_full = value
                OnPropertyChanged("day_fri_full")
            End Set
        End Property

        Public Property day_sat_full As String
            Get
                Return _day_sat_full
            End Get
            Set(ByVal value As String)
                _day_sat_full = value
                OnPropertyChanged("day_sat_full")
            End Set
        End Property

        Public Property day_sun_full As String
            Get
                Return _day_sun_full
            End Get
            Set(ByVal value As String)
                _day_sun_full = value
                OnPropertyChanged("day_sun_full")
            End Set
        End Property

        ''' <summary>
        ''' The tabs_dashboard element fills this entry; a missing element leaves Dashboard.
        ''' </summary>
        Public Property tabs_dashboard As String
            Get
                Return _tabs_dashboard
            End Get
            Set(ByVal value As String)
                _tabs_dashboard = value
                OnPropertyChanged("tabs_dashboard")
            End Set
        End Property

        Public Property tabs_simulation As String
            Get
                Return _tabs_simulation
            End Get
            Set(ByVal value As String)
                _tabs_simulation = value
                OnPropertyChanged("tabs_simulation")
            End Set
        End Property

        ''' <summary>
        ''' A sub-tab label with its own element. Setting it leaves tabs_simulation unchanged.
        ''' </summary>
        Public Property tabs_simulation_setup As String
            Get
                Return _tabs_simulation_setup
            End Get
            Set(ByVal value As String)
                _tabs_simulation_setup = value
                OnPropertyChanged("tabs_simulation_setup")
            End Set
        End Property


        Public Property tabs_simulation_map As String
            Get
                Return _tabs_simulation_map
            End Get
            Set(ByVal value As String)
                _tabs_simulation_map = value
                OnPropertyChanged("tabs_simulation_map")
            End Set
        End Property

        Public Property tabs_simulation_board As String
            Get
                Return _tabs_simulation_board
            End Get
            Set(ByVal value As String)
                _tabs_simulation_board = value
                OnPropertyChanged("tabs_simulation_board")
            End Set
        End Property

        Public Property tabs_statistics As String
            Get
                Return _tabs_statistics
            End Get
            Set(ByVal value As String)
                _tabs_statistics = value
                OnPropertyChanged("tabs_statistics")
            End Set
        End Property

        Public Property tabs_configuration As String
            Get
                Return _tabs_configuration
            End Get
            Set(ByVal value As String)
                _tabs_configuration = value
                OnPropertyChanged("tabs_configuration")
            End Set
        End Property

        Public Property tabs_configuration_aircraft As String
            Get
                Return _tabs_configuration_aircraft
            End Get
            Set(ByVal value As String)
                _tabs_configuration_aircraft = value
                OnPropertyChanged("tabs_configuration_aircraft")
            End Set
        End Property

        Public Property tabs_configuration_fltsim As String
            Get
                Return _tabs_configuration_fltsim
            End Get
            Set(ByVal value As String)
                _tabs_configuration_fltsim = value
                OnPropertyChanged("tabs_configuration_fltsim")
            End Set
        End Property


        Public Property tabs_configuration_traffic As String
            Get
                Return _tabs_configuration_traffic
            End Get
            Set(ByVal value As String)
                _tabs_configuration_traffic = value
                OnPropertyChanged("tabs_configuration_traffic")
            End Set
        End Property


        Public Property tabs_configuration_installs As String
            Get
                Return _tabs_configuration_installs
            End Get
            Set(ByVal value As String)
                _tabs_configuration_installs = value
                OnPropertyChanged("tabs_configuration_installs")
            End Set
        End Property


        Public Property dash_web_title As String
            Get
                Return _dash_web_title
            End Get
            Set(ByVal value As String)
                _dash_web_title = value
                OnPropertyChanged("dash_web_title")
            End Set
        End Property


        Public Property dash_activesim_header As String
            Get
                Return _dash_activesim_header
            End Get
            Set(ByVal value As String)
                _dash_activesim_header = value
                OnPropertyChanged("dash_activesim_header")
            End Set
        End Property

        ''' <summary>
        ''' Header property for the fleet section; the three dash_fleet_ phrases after it are
        ''' separate elements.
        ''' </summary>
        Public Property dash_fleet_header As String
            Get
                Return _dash_fleet_header
            End Get
            Set(ByVal value As String)
                _dash_fleet_header = value
                OnPropertyChanged("dash_fleet_header")
            End Set
        End Property

        Public Property dash_fleet_total As String
            Get
                Return _dash_fleet_total
            End Get
            Set(ByVal value As String)
                _dash_fleet_total = value
                OnPropertyChanged("dash_fleet_total")
            End Set
        End Property

        Public Property dash_fleet_assigned As String
            Get
                Return _dash_fleet_assigned
            End Get
            Set(ByVal value As String)
                _dash_fleet_assigned = value
                OnPropertyChanged("dash_fleet_assigned")
            End Set
        End Property

        Public Property dash_fleet_generic As String
            Get
                Return _dash_fleet_generic
            End Get
            Set(ByVal value As String)
                _dash_fleet_generic = value
                OnPropertyChanged("dash_fleet_generic")
            End Set
        End Property

        ''' <summary>
        ''' The header property; each simsetting label below it is loaded separately.
        ''' </summary>
        Public Property dash_simsetting_header As String
            Get
                Return _dash_simsetting_header
            End Get
            Set(ByVal value As String)
                _dash_simsetting_header = value
                OnPropertyChanged("dash_simsetting_header")
            End Set
        End Property

        ''' <summary>
        ''' Returns {fs} still inside its braces; no replacement is done in this getter.
        ''' </summary>
        Public Property dash_simsetting_uselimit As String
            Get
                Return _dash_simsetting_uselimit
            End Get
            Set(ByVal value As String)
                _dash_simsetting_uselimit = value
                OnPropertyChanged("dash_simsetting_uselimit")
            End Set
        End Property

        Public Property dash_simsetting_limitby As String
            Get
                Return _dash_simsetting_limitby
            End Get
            Set(ByVal value As String)
                _dash_simsetting_limitby = value
                OnPropertyChanged("dash_simsetting_limitby")
            End Set
        End Property

        Public Property dash_simsetting_equipment As String
            Get
                Return _dash_simsetting_equipment
            End Get
            Set(ByVal value As String)
                _dash_simsetting_equipment = value
                OnPropertyChanged("dash_simsetting_equipment")
            End Set
        End Property

        ''' <summary>
        ''' One of at least four properties whose default is airline. Each has its own element name.
        ''' </summary>
        Public Property dash_simsetting_airline As String
            Get
                Return _dash_simsetting_airline
            End Get
            Set(ByVal value As String)
                _dash_simsetting_airline = value
                OnPropertyChanged("dash_simsetting_airline")
            End Set
        End Property

        Public Property dash_simsetting_airport As String
            Get
                Return _dash_simsetting_airport
            End Get
            Set(ByVal value As String)
                _dash_simsetting_airport = value
                OnPropertyChanged("dash_simsetting_airport")
            End Set
        End Property

        Public Property dash_simsetting_exclude As String
            Get
                Return _dash_simsetting_exclude
            End Get
            Set(ByVal value As String)
                _dash_simsetting_exclude = value
                OnPropertyChanged("dash_simsetting_exclude")
            End Set
        End Property

        Public Property dash_simsetting_include As String
            Get
                Return _dash_simsetting_include
            End Get
            Set(ByVal value As String)
                _dash_simsetting_include = value
                OnPropertyChanged("dash_simsetting_include")
            End Set
        End Property

        ''' <summary>
        ''' The {fs} token starts this value. A value without it is accepted like any other string.
        ''' </summary>
        Public Property dash_fltsim_header As String
            Get
                Return _dash_fltsim_header
            End Get
            Set(ByVal value As String)
                _dash_fltsim_header = value
                OnPropertyChanged("dash_fltsim_header")
            End Set
        End Property

        ''' <summary>
        ''' Separate from config_fltsim_density_airline even though both default to the same words.
        ''' </summary>
        Public Property dash_fltsim_airline As String
            Get
                Return _dash_fltsim_airline
            End Get
            Set(ByVal value As String)
                _dash_fltsim_airline = value
                OnPropertyChanged("dash_fltsim_airline")
            End Set
        End Property

        Public Property dash_fltsim_genav As String
            Get
                Return _dash_fltsim_genav
            End Get
            Set(ByVal value As String)
                _dash_fltsim_genav = value
                OnPropertyChanged("dash_fltsim_genav")
            End Set
        End Property

        Public Property dash_fltsim_contrail As String
            Get
                Return _dash_fltsim_contrail
            End Get
            Set(ByVal value As String)
                _dash_fltsim_contrail = value
                OnPropertyChanged("dash_fltsim_contrail")
            End Set
        End Property


        Public Property dash_fltsim_color As String
            Get
                Return _dash_fltsim_color
            End Get
            Set(ByVal value As String)
                _dash_fltsim_color = value
                OnPropertyChanged("dash_fltsim_color")
            End Set
        End Property

        Public Property dash_fltsim_interval As String
            Get
                Return _dash_fltsim_interval
            End Get
            Set(ByVal value As String)
                _dash_fltsim_interval = value
                OnPropertyChanged("dash_fltsim_interval")
            End Set
        End Property

        Public Property dash_fltsim_active As String
            Get
                Return _dash_fltsim_active
            End Get
            Set(ByVal value As String)
                _dash_fltsim_active = value
                OnPropertyChanged("dash_fltsim_active")
            End Set
        End Property


        Public Property dash_spawn_header As String
            Get
                Return _dash_spawn_header
            End Get
            Set(ByVal value As String)
                _dash_spawn_header = value
                OnPropertyChanged("dash_spawn_header")
            End Set
        End Property

        ''' <summary>
        ''' Separate from config_traffic_spawn_framerate even though both default to the same words.
        ''' </summary>
        Public Property dash_spawn_framerate As String
            Get
                Return _dash_spawn_framerate
            End Get
            Set(ByVal value As String)
                _dash_spawn_framerate = value
                OnPropertyChanged("dash_spawn_framerate")
            End Set
        End Property

        Public Property dash_spawn_alt As String
            Get
                Return _dash_spawn_alt
            End Get
            Set(ByVal value As String)
                _dash_spawn_alt = value
                OnPropertyChanged("dash_spawn_alt")
            End Set
        End Property


        Public Property dash_spawn_dist As String
            Get
                Return _dash_spawn_dist
            End Get
            Set(ByVal value As String)
                _dash_spawn_dist = value
                OnPropertyChanged("dash_spawn_dist")
            End Set
        End Property

        Public Property dash_spawn_max As String
            Get
                Return _dash_spawn_max
            End Get
            Set(ByVal value As String)
                _dash_spawn_max = value
                OnPropertyChanged("dash_spawn_max")
            End Set
        End Property


        ''' <summary>
        ''' The header property above the split sentence properties.
        ''' </summary>
        Public Property dash_db_header As String
            Get
                Return _dash_db_header
            End Get
            Set(ByVal value As String)
                _dash_db_header = value
                OnPropertyChanged("dash_db_header")
            End Set
        End Property

        ''' <summary>
        ''' First half of a split sentence. Its second half is dash_db_instruction_2, and each is
        ''' saved and translated separately.
        ''' </summary>
        Public Property dash_db_instruction_1 As String
            Get
                Return _dash_db_instruction_1
            End Get
            Set(ByVal value As String)
                _dash_db_instruction_1 = value
                OnPropertyChanged("dash_db_instruction_1")
            End Set
        End Property

        ''' <summary>
        ''' Second half of the split sentence. A file that translates only one half shows two
        ''' languages side by side.
        ''' </summary>
        Public Property dash_db_instruction_2 As String
            Get
                Return _dash_db_instruction_2
            End Get
            Set(ByVal value As String)
                _dash_db_instruction_2 = value
                OnPropertyChanged("dash_db_instruction_2")
            End Set
        End Property

        'simulation setup
        Public Property sim_setup_time_header As String
            Get
                Return _sim_setup_time_header
            End Get
            Set(ByVal value As String)
                _sim_setup_time_header = value
                OnPropertyChanged("sim_setup_time_header")
            End Set
        End Property

        ''' <summary>
        ''' Holds a whole sentence. The setter takes it unchanged.
        ''' </summary>
        Public Property sim_setup_time_instruction As String
            Get
                Return _sim_setup_time_instruction
            End Get
            Set(ByVal value As String)
                _sim_setup_time_instruction = value
                OnPropertyChanged("sim_setup_time_instruction")
            End Set
        End Property

        Public Property sim_setup_24_header As String
            Get
                Return _sim_setup_24_header
            End Get
            Set(ByVal value As String)
                _sim_setup_24_header = value
                OnPropertyChanged("sim_setup_24_header")
            End Set
        End Property

        Public Property sim_setup_24_checkbox As String
            Get
                Return _sim_setup_24_checkbox
            End Get
            Set(ByVal value As String)
                _sim_setup_24_checkbox = value
                OnPropertyChanged("sim_setup_24_checkbox")
            End Set
        End Property

        Public Property sim_setup_location_header As String
            Get
                Return _sim_setup_location_header
            End Get
            Set(ByVal value As String)
                _sim_setup_location_header = value
                OnPropertyChanged("sim_setup_location_header")
            End Set
        End Property

        Public Property sim_setup_location_instruction As String
            Get
                Return _sim_setup_location_instruction
            End Get
            Set(ByVal value As String)
                _sim_setup_location_instruction = value
                OnPropertyChanged("sim_setup_location_instruction")
            End Set
        End Property


        Public Property sim_setup_location_select As String
            Get
                Return _sim_setup_location_select
            End Get
            Set(ByVal value As String)
                _sim_setup_location_select = value
                OnPropertyChanged("sim_setup_location_select")
            End Set
        End Property

        Public Property sim_setup_drawing_header As String
            Get
                Return _sim_setup_drawing_header
            End Get
            Set(ByVal value As String)
                _sim_setup_drawing_header = value
                OnPropertyChanged("sim_setup_drawing_header")
            End Set
        End Property

        ''' <summary>
        ''' Returns the &amp;#x0a; characters exactly as stored; the getter decodes nothing.
        ''' </summary>
        Public Property sim_setup_drawing_instruction As String
            Get
                Return _sim_setup_drawing_instruction
            End Get
            Set(ByVal value As String)
                _sim_setup_drawing_instruction = value
                OnPropertyChanged("sim_setup_drawing_instruction")
            End Set
        End Property

        ''' <summary>
        ''' First of the four drawing properties whose count help_sim_setup_presets names.
        ''' </summary>
        Public Property sim_setup_drawing_night As String
            Get
                Return _sim_setup_drawing_night
            End Get
            Set(ByVal value As String)
                _sim_setup_drawing_night = value
                OnPropertyChanged("sim_setup_drawing_night")
            End Set
        End Property

        Public Property sim_setup_drawing_border As String
            Get
                Return _sim_setup_drawing_border
            End Get
            Set(ByVal value As String)
                _sim_setup_drawing_border = value
                OnPropertyChanged("sim_setup_drawing_border")
            End Set
        End Property


        Public Property sim_setup_drawing_airport As String
            Get
                Return _sim_setup_drawing_airport
            End Get
            Set(ByVal value As String)
                _sim_setup_drawing_airport = value
                OnPropertyChanged("sim_setup_drawing_airport")
            End Set
        End Property


        Public Property sim_setup_drawing_labels As String
            Get
                Return _sim_setup_drawing_labels
            End Get
            Set(ByVal value As String)
                _sim_setup_drawing_labels = value
                OnPropertyChanged("sim_setup_drawing_labels")
            End Set
        End Property

        Public Property sim_setup_traffic_header As String
            Get
                Return _sim_setup_traffic_header
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_header = value
                OnPropertyChanged("sim_setup_traffic_header")
            End Set
        End Property

        Public Property sim_setup_traffic_instruction As String
            Get
                Return _sim_setup_traffic_instruction
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_instruction = value
                OnPropertyChanged("sim_setup_traffic_instruction")
            End Set
        End Property

        Public Property sim_setup_traffic_route_header As String
            Get
                Return _sim_setup_traffic_route_header
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_route_header = value
                OnPropertyChanged("sim_setup_traffic_route_header")
            End Set
        End Property

        ''' <summary>
        ''' The domestic checkbox label property; its tooltip is tt_sim_setup_domestic.
        ''' </summary>
        Public Property sim_setup_traffic_route_domestic As String
            Get
                Return _sim_setup_traffic_route_domestic
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_route_domestic = value
                OnPropertyChanged("sim_setup_traffic_route_domestic")
            End Set
        End Property

        Public Property sim_setup_traffic_route_international As String
            Get
                Return _sim_setup_traffic_route_international
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_route_international = value
                OnPropertyChanged("sim_setup_traffic_route_international")
            End Set
        End Property


        Public Property sim_setup_traffic_limit_header As String
            Get
                Return _sim_setup_traffic_limit_header
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_limit_header = value
                OnPropertyChanged("sim_setup_traffic_limit_header")
            End Set
        End Property

        Public Property sim_setup_traffic_limit_equipment As String
            Get
                Return _sim_setup_traffic_limit_equipment
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_limit_equipment = value
                OnPropertyChanged("sim_setup_traffic_limit_equipment")
            End Set
        End Property

        Public Property sim_setup_traffic_limit_airline As String
            Get
                Return _sim_setup_traffic_limit_airline
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_limit_airline = value
                OnPropertyChanged("sim_setup_traffic_limit_airline")
            End Set
        End Property

        Public Property sim_setup_traffic_limit_airport As String
            Get
                Return _sim_setup_traffic_limit_airport
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_limit_airport = value
                OnPropertyChanged("sim_setup_traffic_limit_airport")
            End Set
        End Property

        ''' <summary>
        ''' The {fs} token is returned in braces, as with every other token entry.
        ''' </summary>
        Public Property sim_setup_traffic_limit_insim As String
            Get
                Return _sim_setup_traffic_limit_insim
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_limit_insim = value
                OnPropertyChanged("sim_setup_traffic_limit_insim")
            End Set
        End Property

        Public Property sim_setup_traffic_limit_only_header As String
            Get
                Return _sim_setup_traffic_limit_only_header
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_limit_only_header = value
                OnPropertyChanged("sim_setup_traffic_limit_only_header")
            End Set
        End Property

        Public Property sim_setup_traffic_limit_not_header As String
            Get
                Return _sim_setup_traffic_limit_not_header
            End Get
            Set(ByVal value As String)
                _sim_setup_traffic_limit_not_header = value
                OnPropertyChanged("sim_setup_traffic_limit_not_header")
            End Set
        End Property

        ''' <summary>
        ''' The status board setup header property; the find, type, dep and arr properties follow.
        ''' </summary>
        Public Property sim_setup_sb_header As String
            Get
                Return _sim_setup_sb_header
            End Get
            Set(ByVal value As String)
                _sim_setup_sb_header = value
                OnPropertyChanged("sim_setup_sb_header")
            End Set
        End Property

        Public Property sim_setup_sb_find As String
            Get
                Return _sim_setup_sb_find
            End Get
            Set(ByVal value As String)
                _sim_setup_sb_find = value
                OnPropertyChanged("sim_setup_sb_find")
            End Set
        End Property

        Public Property sim_setup_sb_type As String
            Get
                Return _sim_setup_sb_type
            End Get
            Set(ByVal value As String)
                _sim_setup_sb_type = value
                OnPropertyChanged("sim_setup_sb_type")
            End Set
        End Property


        ''' <summary>
        ''' Noun form for departures, separate from sim_board_departing.
        ''' </summary>
        Public Property sim_setup_sb_dep As String
            Get
                Return _sim_setup_sb_dep
            End Get
            Set(ByVal value As String)
                _sim_setup_sb_dep = value
                OnPropertyChanged("sim_setup_sb_dep")
            End Set
        End Property

        Public Property sim_setup_sb_arr As String
            Get
                Return _sim_setup_sb_arr
            End Get
            Set(ByVal value As String)
                _sim_setup_sb_arr = value
                OnPropertyChanged("sim_setup_sb_arr")
            End Set
        End Property


        ' simulation screens 
        Public Property sim_map_simulating As String
            Get
                Return _sim_map_simulating
            End Get
            Set(ByVal value As String)
                _sim_map_simulating = value
                OnPropertyChanged("sim_map_simulating")
            End Set
        End Property


        ''' <summary>
        ''' Same default as sim_board_aircraft, loaded under a different element.
        ''' </summary>
        Public Property sim_map_aircraft As String
            Get
                Return _sim_map_aircraft
            End Get
            Set(ByVal value As String)
                _sim_map_aircraft = value
                OnPropertyChanged("sim_map_aircraft")
            End Set
        End Property

        Public Property sim_map_drawing As String
            Get
                Return _sim_map_drawing
            End Get
            Set(ByVal value As String)
                _sim_map_drawing = value
                OnPropertyChanged("sim_map_drawing")
            End Set
        End Property


        Public Property sim_map_toggle As String
            Get
                Return _sim_map_toggle
            End Get
            Set(ByVal value As String)
                _sim_map_toggle = value
                OnPropertyChanged("sim_map_toggle")
            End Set
        End Property

        ''' <summary>
        ''' The colon is part of the value returned.
        ''' </summary>
        Public Property sim_map_jump As String
            Get
                Return _sim_map_jump
            End Get
            Set(ByVal value As String)
                _sim_map_jump = value
                OnPropertyChanged("sim_map_jump")
            End Set
        End Property

        'board
        Public Property sim_board_airline As String
            Get
                Return _sim_board_airline
            End Get
            Set(ByVal value As String)
                _sim_board_airline = value
                OnPropertyChanged("sim_board_airline")
            End Set
        End Property

        ''' <summary>
        ''' Board column heading property; the sorting described in help texts is not here.
        ''' </summary>
        Public Property sim_board_flight As String
            Get
                Return _sim_board_flight
            End Get
            Set(ByVal value As String)
                _sim_board_flight = value
                OnPropertyChanged("sim_board_flight")
            End Set
        End Property


        Public Property sim_board_destination As String
            Get
                Return _sim_board_destination
            End Get
            Set(ByVal value As String)
                _sim_board_destination = value
                OnPropertyChanged("sim_board_destination")
            End Set
        End Property

        ''' <summary>
        ''' The origin column heading, paired with sim_board_destination.
        ''' </summary>
        Public Property sim_board_origin As String
            Get
                Return _sim_board_origin
            End Get
            Set(ByVal value As String)
                _sim_board_origin = value
                OnPropertyChanged("sim_board_origin")
            End Set
        End Property

        Public Property sim_board_aircraft As String
            Get
                Return _sim_board_aircraft
            End Get
            Set(ByVal value As String)
                _sim_board_aircraft = value
                OnPropertyChanged("sim_board_aircraft")
            End Set
        End Property


        Public Property sim_board_departing As String
            Get
                Return _sim_board_departing
            End Get
            Set(ByVal value As String)
                _sim_board_departing = value
                OnPropertyChanged("sim_board_departing")
            End Set
        End Property

        Public Property sim_board_arriving As String
            Get
                Return _sim_board_arriving
            End Get
            Set(ByVal value As String)
                _sim_board_arriving = value
                OnPropertyChanged("sim_board_arriving")
            End Set
        End Property

        ''' <summary>
        ''' Heading for the status column, whose five words are the sim_board_status_ properties.
        ''' </summary>
        Public Property sim_board_status As String
            Get
                Return _sim_board_status
            End Get
            Set(ByVal value As String)
                _sim_board_status = value
                OnPropertyChanged("sim_board_status")
            End Set
        End Property

        Public Property sim_board_count As String
            Get
                Return _sim_board_count
            End Get
            Set(ByVal value As String)
                _sim_board_count = value
                OnPropertyChanged("sim_board_count")
            End Set
        End Property

        Public Property sim_board_total As String
            Get
                Return _sim_board_total
            End Get
            Set(ByVal value As String)
                _sim_board_total = value
                OnPropertyChanged("sim_board_total")
            End Set
        End Property

        ''' <summary>
        ''' First of the five status word properties. Each loads from its own element.
        ''' </summary>
        Public Property sim_board_status_ontime As String
            Get
                Return _sim_board_status_ontime
            End Get
            Set(ByVal value As String)
                _sim_board_status_ontime = value
                OnPropertyChanged("sim_board_status_ontime")
            End Set
        End Property

        Public Property sim_board_status_gate As String
            Get
                Return _sim_board_status_gate
            End Get
            Set(ByVal value As String)
                _sim_board_status_gate = value
                OnPropertyChanged("sim_board_status_gate")
            End Set
        End Property

        ''' <summary>
        ''' One of the five status words. A file can translate this one and leave the rest.
        ''' </summary>
        Public Property sim_board_status_delayed As String
            Get
                Return _sim_board_status_delayed
            End Get
            Set(ByVal value As String)
                _sim_board_status_delayed = value
                OnPropertyChanged("sim_board_status_delayed")
            End Set
        End Property

        Public Property sim_board_status_boarding As String
            Get
                Return _sim_board_status_boarding
            End Get
            Set(ByVal value As String)
                _sim_board_status_boarding = value
                OnPropertyChanged("sim_board_status_boarding")
            End Set
        End Property

        Public Property sim_board_status_departed As String
            Get
                Return _sim_board_status_departed
            End Get
            Set(ByVal value As String)
                _sim_board_status_departed = value
                OnPropertyChanged("sim_board_status_departed")
            End Set
        End Property


        ' statistics
        Public Property stats_view_type As String
            Get
                Return _stats_view_type
            End Get
            Set(ByVal value As String)
                _stats_view_type = value
                OnPropertyChanged("stats_view_type")
            End Set
        End Property

        ''' <summary>
        ''' First of the three view choice properties.
        ''' </summary>
        Public Property stats_view_hourly As String
            Get
                Return _stats_view_hourly
            End Get
            Set(ByVal value As String)
                _stats_view_hourly = value
                OnPropertyChanged("stats_view_hourly")
            End Set
        End Property

        Public Property stats_view_daily As String
            Get
                Return _stats_view_daily
            End Get
            Set(ByVal value As String)
                _stats_view_daily = value
                OnPropertyChanged("stats_view_daily")
            End Set
        End Property

        Public Property stats_view_weekly As String
            Get
                Return _stats_view_weekly
            End Get
            Set(ByVal value As String)
                _stats_view_weekly = value
                OnPropertyChanged("stats_view_weekly")
            End Set
        End Property

        ''' <summary>
        ''' The colon is part of the stored value.
        ''' </summary>
        Public Property stats_view_airline As String
            Get
                Return _stats_view_airline
            End Get
            Set(ByVal value As String)
                _stats_view_airline = value
                OnPropertyChanged("stats_view_airline")
            End Set
        End Property

        Public Property stats_weekly_percent As String
            Get
                Return _stats_weekly_percent
            End Get
            Set(ByVal value As String)
                _stats_weekly_percent = value
                OnPropertyChanged("stats_weekly_percent")
            End Set
        End Property

        Public Property stats_daily_totals As String
            Get
                Return _stats_daily_totals
            End Get
            Set(ByVal value As String)
                _stats_daily_totals = value
                OnPropertyChanged("stats_daily_totals")
            End Set
        End Property

        Public Property stats_data_source As String
            Get
                Return _stats_data_source
            End Get
            Set(ByVal value As String)
                _stats_data_source = value
                OnPropertyChanged("stats_data_source")
            End Set
        End Property

        Public Property stats_domestic As String
            Get
                Return _stats_domestic
            End Get
            Set(ByVal value As String)
                _stats_domestic = value
                OnPropertyChanged("stats_domestic")
            End Set
        End Property

        Public Property stats_international As String
            Get
                Return _stats_international
            End Get
            Set(ByVal value As String)
                _stats_international = value
                OnPropertyChanged("stats_international")
            End Set
        End Property

        ''' <summary>
        ''' Returns the fragment as stored; no number is joined to it here.
        ''' </summary>
        Public Property stats_worldwide_flights As String
            Get
                Return _stats_worldwide_flights
            End Get
            Set(ByVal value As String)
                _stats_worldwide_flights = value
                OnPropertyChanged("stats_worldwide_flights")
            End Set
        End Property

        Public Property stats_number_of_domestic As String
            Get
                Return _stats_number_of_domestic
            End Get
            Set(ByVal value As String)
                _stats_number_of_domestic = value
                OnPropertyChanged("stats_number_of_domestic")
            End Set
        End Property

        Public Property stats_number_of_international As String
            Get
                Return _stats_number_of_international
            End Get
            Set(ByVal value As String)
                _stats_number_of_international = value
                OnPropertyChanged("stats_number_of_international")
            End Set
        End Property

        Public Property stats_number_of_airport As String
            Get
                Return _stats_number_of_airport
            End Get
            Set(ByVal value As String)
                _stats_number_of_airport = value
                OnPropertyChanged("stats_number_of_airport")
            End Set
        End Property

        Public Property stats_number_of_airline As String
            Get
                Return _stats_number_of_airline
            End Get
            Set(ByVal value As String)
                _stats_number_of_airline = value
                OnPropertyChanged("stats_number_of_airline")
            End Set
        End Property

        Public Property stats_number_of_aircraft As String
            Get
                Return _stats_number_of_aircraft
            End Get
            Set(ByVal value As String)
                _stats_number_of_aircraft = value
                OnPropertyChanged("stats_number_of_aircraft")
            End Set
        End Property

        ''' <summary>
        ''' Same default as config_acft_ai_carrier but a different element.
        ''' </summary>
        Public Property stats_carrier As String
            Get
                Return _stats_carrier
            End Get
            Set(ByVal value As String)
                _stats_carrier = value
                OnPropertyChanged("stats_carrier")
            End Set
        End Property

        Public Property stats_operator As String
            Get
                Return _stats_operator
            End Get
            Set(ByVal value As String)
                _stats_operator = value
                OnPropertyChanged("stats_operator")
            End Set
        End Property

        ''' <summary>
        ''' Returns the fragment with nothing appended.
        ''' </summary>
        Public Property stats_operatedby As String
            Get
                Return _stats_operatedby
            End Get
            Set(ByVal value As String)
                _stats_operatedby = value
                OnPropertyChanged("stats_operatedby")
            End Set
        End Property

        'config main screen
        Public Property config_chk_popup As String
            Get
                Return _config_chk_popup
            End Get
            Set(ByVal value As String)
                _config_chk_popup = value
                OnPropertyChanged("config_chk_popup")
            End Set
        End Property

        ''' <summary>
        ''' Checkbox label property only; it hides nothing.
        ''' </summary>
        Public Property config_chk_tooltip As String
            Get
                Return _config_chk_tooltip
            End Get
            Set(ByVal value As String)
                _config_chk_tooltip = value
                OnPropertyChanged("config_chk_tooltip")
            End Set
        End Property

        ' config aircraft tab
        Public Property config_acft_activesim_header As String
            Get
                Return _config_acft_activesim_header
            End Get
            Set(ByVal value As String)
                _config_acft_activesim_header = value
                OnPropertyChanged("config_acft_activesim_header")
            End Set
        End Property

        ''' <summary>
        ''' Header property of the aircraft selection section.
        ''' </summary>
        Public Property config_acft_ai_header As String
            Get
                Return _config_acft_ai_header
            End Get
            Set(ByVal value As String)
                _config_acft_ai_header = value
                OnPropertyChanged("config_acft_ai_header")
            End Set
        End Property

        ''' <summary>
        ''' Same default as dash_simsetting_equipment and sim_setup_traffic_limit_equipment, each
        ''' with its own element.
        ''' </summary>
        Public Property config_acft_ai_equipment As String
            Get
                Return _config_acft_ai_equipment
            End Get
            Set(ByVal value As String)
                _config_acft_ai_equipment = value
                OnPropertyChanged("config_acft_ai_equipment")
            End Set
        End Property

        Public Property config_acft_ai_carrier As String
            Get
                Return _config_acft_ai_carrier
            End Get
            Set(ByVal value As String)
                _config_acft_ai_carrier = value
                OnPropertyChanged("config_acft_ai_carrier")
            End Set
        End Property

        Public Property config_acft_ai_operator As String
            Get
                Return _config_acft_ai_operator
            End Get
            Set(ByVal value As String)
                _config_acft_ai_operator = value
                OnPropertyChanged("config_acft_ai_operator")
            End Set
        End Property

        Public Property config_acft_fs_header As String
            Get
                Return _config_acft_fs_header
            End Get
            Set(ByVal value As String)
                _config_acft_fs_header = value
                OnPropertyChanged("config_acft_fs_header")
            End Set
        End Property


        ''' <summary>
        ''' The checkbox label property; its tooltip is tt_config_acft_only.
        ''' </summary>
        Public Property config_acft_fs_only As String
            Get
                Return _config_acft_fs_only
            End Get
            Set(ByVal value As String)
                _config_acft_fs_only = value
                OnPropertyChanged("config_acft_fs_only")
            End Set
        End Property

        Public Property config_acft_fs_manufacturer As String
            Get
                Return _config_acft_fs_manufacturer
            End Get
            Set(ByVal value As String)
                _config_acft_fs_manufacturer = value
                OnPropertyChanged("config_acft_fs_manufacturer")
            End Set
        End Property


        Public Property config_acft_fs_type As String
            Get
                Return _config_acft_fs_type
            End Get
            Set(ByVal value As String)
                _config_acft_fs_type = value
                OnPropertyChanged("config_acft_fs_type")
            End Set
        End Property


        Public Property config_acft_fs_variation As String
            Get
                Return _config_acft_fs_variation
            End Get
            Set(ByVal value As String)
                _config_acft_fs_variation = value
                OnPropertyChanged("config_acft_fs_variation")
            End Set
        End Property


        Public Property config_acft_repaint_header As String
            Get
                Return _config_acft_repaint_header
            End Get
            Set(ByVal value As String)
                _config_acft_repaint_header = value
                OnPropertyChanged("config_acft_repaint_header")
            End Set
        End Property

        ''' <summary>
        ''' A two-sentence value with double spaces kept inside.
        ''' </summary>
        Public Property config_acft_repaint_instruction As String
            Get
                Return _config_acft_repaint_instruction
            End Get
            Set(ByVal value As String)
                _config_acft_repaint_instruction = value
                OnPropertyChanged("config_acft_repaint_instruction")
            End Set
        End Property


        Public Property config_acft_sortby As String
            Get
                Return _config_acft_sortby
            End Get
            Set(ByVal value As String)
                _config_acft_sortby = value
                OnPropertyChanged("config_acft_sortby")
            End Set
        End Property


        ' config fltsim tab
        Public Property config_fltsim_density_header As String
            Get
                Return _config_fltsim_density_header
            End Get
            Set(ByVal value As String)
                _config_fltsim_density_header = value
                OnPropertyChanged("config_fltsim_density_header")
            End Set
        End Property


        ''' <summary>
        ''' Holds {fs} and a single {lf}; both come back from the getter unreplaced.
        ''' </summary>
        Public Property config_fltsim_density_instruction As String
            Get
                Return _config_fltsim_density_instruction
            End Get
            Set(ByVal value As String)
                _config_fltsim_density_instruction = value
                OnPropertyChanged("config_fltsim_density_instruction")
            End Set
        End Property


        Public Property config_fltsim_density_airline As String
            Get
                Return _config_fltsim_density_airline
            End Get
            Set(ByVal value As String)
                _config_fltsim_density_airline = value
                OnPropertyChanged("config_fltsim_density_airline")
            End Set
        End Property

        ''' <summary>
        ''' Same default as config_fltsim_density_genav_label.
        ''' </summary>
        Public Property config_fltsim_density_airline_label As String
            Get
                Return _config_fltsim_density_airline_label
            End Get
            Set(ByVal value As String)
                _config_fltsim_density_airline_label = value
                OnPropertyChanged("config_fltsim_density_airline_label")
            End Set
        End Property

        ''' <summary>
        ''' The general aviation label, paired with config_fltsim_density_airline.
        ''' </summary>
        Public Property config_fltsim_density_genav As String
            Get
                Return _config_fltsim_density_genav
            End Get
            Set(ByVal value As String)
                _config_fltsim_density_genav = value
                OnPropertyChanged("config_fltsim_density_genav")
            End Set
        End Property

        Public Property config_fltsim_density_genav_label As String
            Get
                Return _config_fltsim_density_genav_label
            End Get
            Set(ByVal value As String)
                _config_fltsim_density_genav_label = value
                OnPropertyChanged("config_fltsim_density_genav_label")
            End Set
        End Property


        Public Property config_fltsim_contrail_header As String
            Get
                Return _config_fltsim_contrail_header
            End Get
            Set(ByVal value As String)
                _config_fltsim_contrail_header = value
                OnPropertyChanged("config_fltsim_contrail_header")
            End Set
        End Property


        Public Property config_fltsim_contrail_instruction As String
            Get
                Return _config_fltsim_contrail_instruction
            End Get
            Set(ByVal value As String)
                _config_fltsim_contrail_instruction = value
                OnPropertyChanged("config_fltsim_contrail_instruction")
            End Set
        End Property

        Public Property config_fltsim_contrail_length As String
            Get
                Return _config_fltsim_contrail_length
            End Get
            Set(ByVal value As String)
                _config_fltsim_contrail_length = value
                OnPropertyChanged("config_fltsim_contrail_length")
            End Set
        End Property


        Public Property config_fltsim_contrail_length_label As String
            Get
                Return _config_fltsim_contrail_length_label
            End Get
            Set(ByVal value As String)
                _config_fltsim_contrail_length_label = value
                OnPropertyChanged("config_fltsim_contrail_length_label")
            End Set
        End Property


        ''' <summary>
        ''' Header property for the tail number section.
        ''' </summary>
        Public Property config_fltsim_tail_header As String
            Get
                Return _config_fltsim_tail_header
            End Get
            Set(ByVal value As String)
                _config_fltsim_tail_header = value
                OnPropertyChanged("config_fltsim_tail_header")
            End Set
        End Property


        Public Property config_fltsim_tail_instruction As String
            Get
                Return _config_fltsim_tail_instruction
            End Get
            Set(ByVal value As String)
                _config_fltsim_tail_instruction = value
                OnPropertyChanged("config_fltsim_tail_instruction")
            End Set
        End Property

        Public Property config_fltsim_tail_airline As String
            Get
                Return _config_fltsim_tail_airline
            End Get
            Set(ByVal value As String)
                _config_fltsim_tail_airline = value
                OnPropertyChanged("config_fltsim_tail_airline")
            End Set
        End Property


        Public Property config_fltsim_tail_selected As String
            Get
                Return _config_fltsim_tail_selected
            End Get
            Set(ByVal value As String)
                _config_fltsim_tail_selected = value
                OnPropertyChanged("config_fltsim_tail_selected")
            End Set
        End Property


        Public Property config_fltsim_tail_country As String
            Get
                Return _config_fltsim_tail_country
            End Get
            Set(ByVal value As String)
                _config_fltsim_tail_country = value
                OnPropertyChanged("config_fltsim_tail_country")
            End Set
        End Property


        ''' <summary>
        ''' Returns only the word rule; no rule is stored here.
        ''' </summary>
        Public Property config_fltsim_tail_rule As String
            Get
                Return _config_fltsim_tail_rule
            End Get
            Set(ByVal value As String)
                _config_fltsim_tail_rule = value
                OnPropertyChanged("config_fltsim_tail_rule")
            End Set
        End Property


        Public Property config_fltsim_label_header As String
            Get
                Return _config_fltsim_label_header
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_header = value
                OnPropertyChanged("config_fltsim_label_header")
            End Set
        End Property

        Public Property config_fltsim_label_instruction As String
            Get
                Return _config_fltsim_label_instruction
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_instruction = value
                OnPropertyChanged("config_fltsim_label_instruction")
            End Set
        End Property

        ''' <summary>
        ''' First of the ten label option properties.
        ''' </summary>
        Public Property config_fltsim_label_manufacturer As String
            Get
                Return _config_fltsim_label_manufacturer
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_manufacturer = value
                OnPropertyChanged("config_fltsim_label_manufacturer")
            End Set
        End Property


        Public Property config_fltsim_label_type As String
            Get
                Return _config_fltsim_label_type
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_type = value
                OnPropertyChanged("config_fltsim_label_type")
            End Set
        End Property


        Public Property config_fltsim_label_tail As String
            Get
                Return _config_fltsim_label_tail
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_tail = value
                OnPropertyChanged("config_fltsim_label_tail")
            End Set
        End Property


        Public Property config_fltsim_label_distance As String
            Get
                Return _config_fltsim_label_distance
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_distance = value
                OnPropertyChanged("config_fltsim_label_distance")
            End Set
        End Property


        Public Property config_fltsim_label_altitude As String
            Get
                Return _config_fltsim_label_altitude
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_altitude = value
                OnPropertyChanged("config_fltsim_label_altitude")
            End Set
        End Property

        Public Property config_fltsim_label_airspeed As String
            Get
                Return _config_fltsim_label_airspeed
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_airspeed = value
                OnPropertyChanged("config_fltsim_label_airspeed")
            End Set
        End Property


        Public Property config_fltsim_label_heading As String
            Get
                Return _config_fltsim_label_heading
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_heading = value
                OnPropertyChanged("config_fltsim_label_heading")
            End Set
        End Property


        Public Property config_fltsim_label_callsign As String
            Get
                Return _config_fltsim_label_callsign
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_callsign = value
                OnPropertyChanged("config_fltsim_label_callsign")
            End Set
        End Property


        Public Property config_fltsim_label_fltnum As String
            Get
                Return _config_fltsim_label_fltnum
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_fltnum = value
                OnPropertyChanged("config_fltsim_label_fltnum")
            End Set
        End Property


        Public Property config_fltsim_label_plan As String
            Get
                Return _config_fltsim_label_plan
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_plan = value
                OnPropertyChanged("config_fltsim_label_plan")
            End Set
        End Property


        ''' <summary>
        ''' One of the two show options, paired with config_fltsim_label_own.
        ''' </summary>
        Public Property config_fltsim_label_ai As String
            Get
                Return _config_fltsim_label_ai
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_ai = value
                OnPropertyChanged("config_fltsim_label_ai")
            End Set
        End Property

        Public Property config_fltsim_label_own As String
            Get
                Return _config_fltsim_label_own
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_own = value
                OnPropertyChanged("config_fltsim_label_own")
            End Set
        End Property

        ''' <summary>
        ''' The colon is part of the stored value.
        ''' </summary>
        Public Property config_fltsim_label_color As String
            Get
                Return _config_fltsim_label_color
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color = value
                OnPropertyChanged("config_fltsim_label_color")
            End Set
        End Property


        ''' <summary>
        ''' Colour names as words only; setting one changes no colour.
        ''' </summary>
        Public Property config_fltsim_label_color_dblue As String
            Get
                Return _config_fltsim_label_color_dblue
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_dblue = value
                OnPropertyChanged("config_fltsim_label_color_dblue")
            End Set
        End Property

        Public Property config_fltsim_label_color_lblue As String
            Get
                Return _config_fltsim_label_color_lblue
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_lblue = value
                OnPropertyChanged("config_fltsim_label_color_lblue")
            End Set
        End Property

        Public Property config_fltsim_label_color_green As String
            Get
                Return _config_fltsim_label_color_green
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_green = value
                OnPropertyChanged("config_fltsim_label_color_green")
            End Set
        End Property


        Public Property config_fltsim_label_color_red As String
            Get
                Return _config_fltsim_label_color_red
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_red = value
                OnPropertyChanged("config_fltsim_label_color_red")
            End Set
        End Property

        Public Property config_fltsim_label_color_maroon As String
            Get
                Return _config_fltsim_label_color_maroon
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_maroon = value
                OnPropertyChanged("config_fltsim_label_color_maroon")
            End Set
        End Property


        Public Property config_fltsim_label_color_orange As String
            Get
                Return _config_fltsim_label_color_orange
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_orange = value
                OnPropertyChanged("config_fltsim_label_color_orange")
            End Set
        End Property

        Public Property config_fltsim_label_color_yellow As String
            Get
                Return _config_fltsim_label_color_yellow
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_yellow = value
                OnPropertyChanged("config_fltsim_label_color_yellow")
            End Set
        End Property

        Public Property config_fltsim_label_color_white As String
            Get
                Return _config_fltsim_label_color_white
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_color_white = value
                OnPropertyChanged("config_fltsim_label_color_white")
            End Set
        End Property

        ''' <summary>
        ''' Pairs with config_fltsim_label_second.
        ''' </summary>
        Public Property config_fltsim_label_delay As String
            Get
                Return _config_fltsim_label_delay
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_delay = value
                OnPropertyChanged("config_fltsim_label_delay")
            End Set
        End Property


        Public Property config_fltsim_label_second As String
            Get
                Return _config_fltsim_label_second
            End Get
            Set(ByVal value As String)
                _config_fltsim_label_second = value
                OnPropertyChanged("config_fltsim_label_second")
            End Set
        End Property


        ' config traffic tab
        Public Property config_traffic_key_header As String
            Get
                Return _config_traffic_key_header
            End Get
            Set(ByVal value As String)
                _config_traffic_key_header = value
                OnPropertyChanged("config_traffic_key_header")
            End Set
        End Property

        ''' <summary>
        ''' Holds {fs} twice; the getter returns both unreplaced.
        ''' </summary>
        Public Property config_traffic_key_instruction As String
            Get
                Return _config_traffic_key_instruction
            End Get
            Set(ByVal value As String)
                _config_traffic_key_instruction = value
                OnPropertyChanged("config_traffic_key_instruction")
            End Set
        End Property


        Public Property config_traffic_key_toggle As String
            Get
                Return _config_traffic_key_toggle
            End Get
            Set(ByVal value As String)
                _config_traffic_key_toggle = value
                OnPropertyChanged("config_traffic_key_toggle")
            End Set
        End Property


        Public Property config_traffic_key_approach As String
            Get
                Return _config_traffic_key_approach
            End Get
            Set(ByVal value As String)
                _config_traffic_key_approach = value
                OnPropertyChanged("config_traffic_key_approach")
            End Set
        End Property

        ''' <summary>
        ''' Shortcut label property; no key is stored with it.
        ''' </summary>
        Public Property config_traffic_key_reset As String
            Get
                Return _config_traffic_key_reset
            End Get
            Set(ByVal value As String)
                _config_traffic_key_reset = value
                OnPropertyChanged("config_traffic_key_reset")
            End Set
        End Property

        Public Property config_traffic_key_increase As String
            Get
                Return _config_traffic_key_increase
            End Get
            Set(ByVal value As String)
                _config_traffic_key_increase = value
                OnPropertyChanged("config_traffic_key_increase")
            End Set
        End Property


        ''' <summary>
        ''' Element name spelled exactly like the property; other spellings do not load.
        ''' </summary>
        Public Property config_traffic_key_descrease As String
            Get
                Return _config_traffic_key_descrease
            End Get
            Set(ByVal value As String)
                _config_traffic_key_descrease = value
                OnPropertyChanged("config_traffic_key_descrease")
            End Set
        End Property

        Public Property config_traffic_spawn_header As String
            Get
                Return _config_traffic_spawn_header
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_header = value
                OnPropertyChanged("config_traffic_spawn_header")
            End Set
        End Property

        Public Property config_traffic_spawn_instruction As String
            Get
                Return _config_traffic_spawn_instruction
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_instruction = value
                OnPropertyChanged("config_traffic_spawn_instruction")
            End Set
        End Property

        ''' <summary>
        ''' Separate from dash_spawn_framerate despite the same default.
        ''' </summary>
        Public Property config_traffic_spawn_framerate As String
            Get
                Return _config_traffic_spawn_framerate
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_framerate = value
                OnPropertyChanged("config_traffic_spawn_framerate")
            End Set
        End Property

        Public Property config_traffic_spawn_framerate_label As String
            Get
                Return _config_traffic_spawn_framerate_label
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_framerate_label = value
                OnPropertyChanged("config_traffic_spawn_framerate_label")
            End Set
        End Property

        Public Property config_traffic_spawn_altitude As String
            Get
                Return _config_traffic_spawn_altitude
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_altitude = value
                OnPropertyChanged("config_traffic_spawn_altitude")
            End Set
        End Property


        Public Property config_traffic_spawn_altitude_label As String
            Get
                Return _config_traffic_spawn_altitude_label
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_altitude_label = value
                OnPropertyChanged("config_traffic_spawn_altitude_label")
            End Set
        End Property

        ''' <summary>
        ''' Label property for spawn distance; its unit label is
        ''' config_traffic_spawn_distance_label.
        ''' </summary>
        Public Property config_traffic_spawn_distance As String
            Get
                Return _config_traffic_spawn_distance
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_distance = value
                OnPropertyChanged("config_traffic_spawn_distance")
            End Set
        End Property

        Public Property config_traffic_spawn_distance_label As String
            Get
                Return _config_traffic_spawn_distance_label
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_distance_label = value
                OnPropertyChanged("config_traffic_spawn_distance_label")
            End Set
        End Property

        Public Property config_traffic_spawn_max As String
            Get
                Return _config_traffic_spawn_max
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_max = value
                OnPropertyChanged("config_traffic_spawn_max")
            End Set
        End Property

        Public Property config_traffic_spawn_max_label As String
            Get
                Return _config_traffic_spawn_max_label
            End Get
            Set(ByVal value As String)
                _config_traffic_spawn_max_label = value
                OnPropertyChanged("config_traffic_spawn_max_label")
            End Set
        End Property

        ''' <summary>
        ''' Header property above the instruction with the {title} token.
        ''' </summary>
        Public Property config_traffic_db_header As String
            Get
                Return _config_traffic_db_header
            End Get
            Set(ByVal value As String)
                _config_traffic_db_header = value
                OnPropertyChanged("config_traffic_db_header")
            End Set
        End Property

        ''' <summary>
        ''' This entry holds {fs}, {lf} and {title} tokens. The setter stores the text as given and
        ''' expands none of them.
        ''' </summary>
        Public Property config_traffic_db_instruction As String
            Get
                Return _config_traffic_db_instruction
            End Get
            Set(ByVal value As String)
                _config_traffic_db_instruction = value
                OnPropertyChanged("config_traffic_db_instruction")
            End Set
        End Property


        ''' <summary>
        ''' Same default as config_acft_activesim_header but its own element.
        ''' </summary>
        Public Property config_installs_activesim_header As String
            Get
                Return _config_installs_activesim_header
            End Get
            Set(ByVal value As String)
                _config_installs_activesim_header = value
                OnPropertyChanged("config_installs_activesim_header")
            End Set
        End Property

        ''' <summary>
        ''' First half of the split installs sentence.
        ''' </summary>
        Public Property config_installs_activesim_instruction_1 As String
            Get
                Return _config_installs_activesim_instruction_1
            End Get
            Set(ByVal value As String)
                _config_installs_activesim_instruction_1 = value
                OnPropertyChanged("config_installs_activesim_instruction_1")
            End Set
        End Property


        ''' <summary>
        ''' Second half of the split installs sentence.
        ''' </summary>
        Public Property config_installs_activesim_instruction_2 As String
            Get
                Return _config_installs_activesim_instruction_2
            End Get
            Set(ByVal value As String)
                _config_installs_activesim_instruction_2 = value
                OnPropertyChanged("config_installs_activesim_instruction_2")
            End Set
        End Property

        Public Property config_installs_directory As String
            Get
                Return _config_installs_directory
            End Get
            Set(ByVal value As String)
                _config_installs_directory = value
                OnPropertyChanged("config_installs_directory")
            End Set
        End Property

        ''' <summary>
        ''' Sentence fragment, returned with nothing added.
        ''' </summary>
        Public Property config_installs_associated As String
            Get
                Return _config_installs_associated
            End Get
            Set(ByVal value As String)
                _config_installs_associated = value
                OnPropertyChanged("config_installs_associated")
            End Set
        End Property

        Public Property config_installs_main_directory As String
            Get
                Return _config_installs_main_directory
            End Get
            Set(ByVal value As String)
                _config_installs_main_directory = value
                OnPropertyChanged("config_installs_main_directory")
            End Set
        End Property


        ''' <summary>
        ''' The aircraft folder label, which help_config_install calls Aircraft Directory.
        ''' </summary>
        Public Property config_installs_aircraft_directory As String
            Get
                Return _config_installs_aircraft_directory
            End Get
            Set(ByVal value As String)
                _config_installs_aircraft_directory = value
                OnPropertyChanged("config_installs_aircraft_directory")
            End Set
        End Property

        Public Property config_installs_aircraft_available As String
            Get
                Return _config_installs_aircraft_available
            End Get
            Set(ByVal value As String)
                _config_installs_aircraft_available = value
                OnPropertyChanged("config_installs_aircraft_available")
            End Set
        End Property


        'tt_searchfor
        Public Property searchfor As String
            Get
                ' The setter stores any length. Nothing in this class enforces the limit noted on
                ' the field.
                Return _searchfor
            End Get
            Set(ByVal value As String)
                _searchfor = value
                OnPropertyChanged("searchfor")
            End Set
        End Property


        ''' <summary>
        ''' Tooltip property for search boxes; the placeholder is searchfor.
        ''' </summary>
        Public Property tt_search As String
            Get
                Return _tt_search
            End Get
            Set(ByVal value As String)
                _tt_search = value
                OnPropertyChanged("tt_search")
            End Set
        End Property

        ''' <summary>
        ''' Generic list tooltip. It carries no token.
        ''' </summary>
        Public Property tt_select As String
            Get
                Return _tt_select
            End Get
            Set(ByVal value As String)
                _tt_select = value
                OnPropertyChanged("tt_select")
            End Set
        End Property

        Public Property tt_savesettings As String
            Get
                Return _tt_savesettings
            End Get
            Set(ByVal value As String)
                _tt_savesettings = value
                OnPropertyChanged("tt_savesettings")
            End Set
        End Property

        ''' <summary>
        ''' The language selector tooltip is itself translated like every entry.
        ''' </summary>
        Public Property tt_language As String
            Get
                Return _tt_language
            End Get
            Set(ByVal value As String)
                _tt_language = value
                OnPropertyChanged("tt_language")
            End Set
        End Property


        ' dashboard 
        Public Property tt_dash_simselect As String
            Get
                Return _tt_dash_simselect
            End Get
            Set(ByVal value As String)
                _tt_dash_simselect = value
                OnPropertyChanged("tt_dash_simselect")
            End Set
        End Property

        ''' <summary>
        ''' Dashboard tooltip beginning Click to modify.
        ''' </summary>
        Public Property tt_dash_fleet As String
            Get
                Return _tt_dash_fleet
            End Get
            Set(ByVal value As String)
                _tt_dash_fleet = value
                OnPropertyChanged("tt_dash_fleet")
            End Set
        End Property

        Public Property tt_dash_limit As String
            Get
                Return _tt_dash_limit
            End Get
            Set(ByVal value As String)
                _tt_dash_limit = value
                OnPropertyChanged("tt_dash_limit")
            End Set
        End Property

        ''' <summary>
        ''' Holds {fs} mid-sentence.
        ''' </summary>
        Public Property tt_dash_fs As String
            Get
                Return _tt_dash_fs
            End Get
            Set(ByVal value As String)
                _tt_dash_fs = value
                OnPropertyChanged("tt_dash_fs")
            End Set
        End Property

        ''' <summary>
        ''' Dashboard tooltip for the spawn settings section.
        ''' </summary>
        Public Property tt_dash_spawn As String
            Get
                Return _tt_dash_spawn
            End Get
            Set(ByVal value As String)
                _tt_dash_spawn = value
                OnPropertyChanged("tt_dash_spawn")
            End Set
        End Property


        Public Property tt_dash_db As String
            Get
                Return _tt_dash_db
            End Get
            Set(ByVal value As String)
                _tt_dash_db = value
                OnPropertyChanged("tt_dash_db")
            End Set
        End Property


        ' sim setup screen
        Public Property tt_sim_setup_day As String
            Get
                Return _tt_sim_setup_day
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_day = value
                OnPropertyChanged("tt_sim_setup_day")
            End Set
        End Property

        ''' <summary>
        ''' The zulu hour tooltip; no time is held here.
        ''' </summary>
        Public Property tt_sim_setup_hour As String
            Get
                Return _tt_sim_setup_hour
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_hour = value
                OnPropertyChanged("tt_sim_setup_hour")
            End Set
        End Property


        Public Property tt_sim_setup_minute As String
            Get
                Return _tt_sim_setup_minute
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_minute = value
                OnPropertyChanged("tt_sim_setup_minute")
            End Set
        End Property


        Public Property tt_sim_setup_24hour As String
            Get
                Return _tt_sim_setup_24hour
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_24hour = value
                OnPropertyChanged("tt_sim_setup_24hour")
            End Set
        End Property

        ''' <summary>
        ''' Tooltip for the starting location list.
        ''' </summary>
        Public Property tt_sim_setup_location As String
            Get
                Return _tt_sim_setup_location
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_location = value
                OnPropertyChanged("tt_sim_setup_location")
            End Set
        End Property

        ''' <summary>
        ''' First of the four drawing tooltips.
        ''' </summary>
        Public Property tt_sim_setup_night As String
            Get
                Return _tt_sim_setup_night
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_night = value
                OnPropertyChanged("tt_sim_setup_night")
            End Set
        End Property

        Public Property tt_sim_setup_border As String
            Get
                Return _tt_sim_setup_border
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_border = value
                OnPropertyChanged("tt_sim_setup_border")
            End Set
        End Property

        Public Property tt_sim_setup_airport As String
            Get
                Return _tt_sim_setup_airport
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_airport = value
                OnPropertyChanged("tt_sim_setup_airport")
            End Set
        End Property

        Public Property tt_sim_setup_labels As String
            Get
                Return _tt_sim_setup_labels
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_labels = value
                OnPropertyChanged("tt_sim_setup_labels")
            End Set
        End Property

        Public Property tt_sim_setup_domestic As String
            Get
                Return _tt_sim_setup_domestic
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_domestic = value
                OnPropertyChanged("tt_sim_setup_domestic")
            End Set
        End Property

        Public Property tt_sim_setup_international As String
            Get
                Return _tt_sim_setup_international
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_international = value
                OnPropertyChanged("tt_sim_setup_international")
            End Set
        End Property


        ''' <summary>
        ''' Pairs with button_remove.
        ''' </summary>
        Public Property tt_sim_setup_remove As String
            Get
                Return _tt_sim_setup_remove
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_remove = value
                OnPropertyChanged("tt_sim_setup_remove")
            End Set
        End Property

        Public Property tt_sim_setup_only As String
            Get
                Return _tt_sim_setup_only
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_only = value
                OnPropertyChanged("tt_sim_setup_only")
            End Set
        End Property

        Public Property tt_sim_setup_not As String
            Get
                Return _tt_sim_setup_not
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_not = value
                OnPropertyChanged("tt_sim_setup_not")
            End Set
        End Property

        ''' <summary>
        ''' Holds {fs} at its end.
        ''' </summary>
        Public Property tt_sim_setup_uselimit As String
            Get
                Return _tt_sim_setup_uselimit
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_uselimit = value
                OnPropertyChanged("tt_sim_setup_uselimit")
            End Set
        End Property

        ''' <summary>
        ''' Pairs with sim_setup_traffic_limit_only_header.
        ''' </summary>
        Public Property tt_sim_setup_limitonly As String
            Get
                Return _tt_sim_setup_limitonly
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_limitonly = value
                OnPropertyChanged("tt_sim_setup_limitonly")
            End Set
        End Property

        Public Property tt_sim_setup_limitnot As String
            Get
                Return _tt_sim_setup_limitnot
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_limitnot = value
                OnPropertyChanged("tt_sim_setup_limitnot")
            End Set
        End Property


        Public Property tt_sim_setup_departure As String
            Get
                Return _tt_sim_setup_departure
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_departure = value
                OnPropertyChanged("tt_sim_setup_departure")
            End Set
        End Property

        Public Property tt_sim_setup_arrival As String
            Get
                Return _tt_sim_setup_arrival
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_arrival = value
                OnPropertyChanged("tt_sim_setup_arrival")
            End Set
        End Property

        ''' <summary>
        ''' Pairs with button_start_sim.
        ''' </summary>
        Public Property tt_sim_setup_startsim As String
            Get
                Return _tt_sim_setup_startsim
            End Get
            Set(ByVal value As String)
                _tt_sim_setup_startsim = value
                OnPropertyChanged("tt_sim_setup_startsim")
            End Set
        End Property

        ' statistics
        Public Property tt_stats_hourly As String
            Get
                Return _tt_stats_hourly
            End Get
            Set(ByVal value As String)
                _tt_stats_hourly = value
                OnPropertyChanged("tt_stats_hourly")
            End Set
        End Property

        ''' <summary>
        ''' Daily view tooltip.
        ''' </summary>
        Public Property tt_stats_daily As String
            Get
                Return _tt_stats_daily
            End Get
            Set(ByVal value As String)
                _tt_stats_daily = value
                OnPropertyChanged("tt_stats_daily")
            End Set
        End Property

        Public Property tt_stats_weekly As String
            Get
                Return _tt_stats_weekly
            End Get
            Set(ByVal value As String)
                _tt_stats_weekly = value
                OnPropertyChanged("tt_stats_weekly")
            End Set
        End Property


        ''' <summary>
        ''' Airline selection tooltip.
        ''' </summary>
        Public Property tt_stats_airline As String
            Get
                Return _tt_stats_airline
            End Get
            Set(ByVal value As String)
                _tt_stats_airline = value
                OnPropertyChanged("tt_stats_airline")
            End Set
        End Property


        ' configuration
        Public Property tt_config_acft_simselect As String
            Get
                Return _tt_config_acft_simselect
            End Get
            Set(ByVal value As String)
                _tt_config_acft_simselect = value
                OnPropertyChanged("tt_config_acft_simselect")
            End Set
        End Property

        ''' <summary>
        ''' Pairs with config_acft_fs_only.
        ''' </summary>
        Public Property tt_config_acft_only As String
            Get
                Return _tt_config_acft_only
            End Get
            Set(ByVal value As String)
                _tt_config_acft_only = value
                OnPropertyChanged("tt_config_acft_only")
            End Set
        End Property

        Public Property tt_config_acft_equipment As String
            Get
                Return _tt_config_acft_equipment
            End Get
            Set(ByVal value As String)
                _tt_config_acft_equipment = value
                OnPropertyChanged("tt_config_acft_equipment")
            End Set
        End Property

        Public Property tt_config_acft_airline As String
            Get
                Return _tt_config_acft_airline
            End Get
            Set(ByVal value As String)
                _tt_config_acft_airline = value
                OnPropertyChanged("tt_config_acft_airline")
            End Set
        End Property

        ''' <summary>
        ''' Pairs with button_assign_repaint.
        ''' </summary>
        Public Property tt_config_acft_assign As String
            Get
                Return _tt_config_acft_assign
            End Get
            Set(ByVal value As String)
                _tt_config_acft_assign = value
                OnPropertyChanged("tt_config_acft_assign")
            End Set
        End Property

        ''' <summary>
        ''' Pairs with button_remove on the assigned list.
        ''' </summary>
        Public Property tt_config_acft_remove As String
            Get
                Return _tt_config_acft_remove
            End Get
            Set(ByVal value As String)
                _tt_config_acft_remove = value
                OnPropertyChanged("tt_config_acft_remove")
            End Set
        End Property

        ''' <summary>
        ''' Percentage slider tooltip; no percentage is checked here.
        ''' </summary>
        Public Property tt_config_acft_slider As String
            Get
                Return _tt_config_acft_slider
            End Get
            Set(ByVal value As String)
                _tt_config_acft_slider = value
                OnPropertyChanged("tt_config_acft_slider")
            End Set
        End Property

        Public Property tt_config_acft_saverepaint As String
            Get
                Return _tt_config_acft_saverepaint
            End Get
            Set(ByVal value As String)
                _tt_config_acft_saverepaint = value
                OnPropertyChanged("tt_config_acft_saverepaint")
            End Set
        End Property


        ''' <summary>
        ''' Declared among the aircraft tooltips, though Clone copies it after the window tooltips.
        ''' </summary>
        Public Property tt_config_acft_once As String
            Get
                Return _tt_config_acft_once
            End Get
            Set(ByVal value As String)
                _tt_config_acft_once = value
                OnPropertyChanged("tt_config_acft_once")
            End Set
        End Property

        Public Property tt_config_fs_density_slider As String
            Get
                Return _tt_config_fs_density_slider
            End Get
            Set(ByVal value As String)
                _tt_config_fs_density_slider = value
                OnPropertyChanged("tt_config_fs_density_slider")
            End Set
        End Property

        Public Property tt_config_fs_contrail_slider As String
            Get
                Return _tt_config_fs_contrail_slider
            End Get
            Set(ByVal value As String)
                _tt_config_fs_contrail_slider = value
                OnPropertyChanged("tt_config_fs_contrail_slider")
            End Set
        End Property

        Public Property tt_config_fs_tail_save As String
            Get
                Return _tt_config_fs_tail_save
            End Get
            Set(ByVal value As String)
                _tt_config_fs_tail_save = value
                OnPropertyChanged("tt_config_fs_tail_save")
            End Set
        End Property

        ''' <summary>
        ''' Tooltip for entering a tail rule; no rule is checked.
        ''' </summary>
        Public Property tt_config_fs_rule As String
            Get
                Return _tt_config_fs_rule
            End Get
            Set(ByVal value As String)
                _tt_config_fs_rule = value
                OnPropertyChanged("tt_config_fs_rule")
            End Set
        End Property

        ''' <summary>
        ''' First of the twelve label tooltips.
        ''' </summary>
        Public Property tt_config_fs_label_manufacturer As String
            Get
                Return _tt_config_fs_label_manufacturer
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_manufacturer = value
                OnPropertyChanged("tt_config_fs_label_manufacturer")
            End Set
        End Property

        ''' <summary>
        ''' Airframe type tooltip.
        ''' </summary>
        Public Property tt_config_fs_label_type As String
            Get
                Return _tt_config_fs_label_type
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_type = value
                OnPropertyChanged("tt_config_fs_label_type")
            End Set
        End Property

        Public Property tt_config_fs_label_tail As String
            Get
                Return _tt_config_fs_label_tail
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_tail = value
                OnPropertyChanged("tt_config_fs_label_tail")
            End Set
        End Property


        Public Property tt_config_fs_label_dist As String
            Get
                Return _tt_config_fs_label_dist
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_dist = value
                OnPropertyChanged("tt_config_fs_label_dist")
            End Set
        End Property

        Public Property tt_config_fs_label_alt As String
            Get
                Return _tt_config_fs_label_alt
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_alt = value
                OnPropertyChanged("tt_config_fs_label_alt")
            End Set
        End Property

        Public Property tt_config_fs_label_speed As String
            Get
                Return _tt_config_fs_label_speed
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_speed = value
                OnPropertyChanged("tt_config_fs_label_speed")
            End Set
        End Property

        Public Property tt_config_fs_label_heading As String
            Get
                Return _tt_config_fs_label_heading
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_heading = value
                OnPropertyChanged("tt_config_fs_label_heading")
            End Set
        End Property

        Public Property tt_config_fs_label_callsign As String
            Get
                Return _tt_config_fs_label_callsign
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_callsign = value
                OnPropertyChanged("tt_config_fs_label_callsign")
            End Set
        End Property


        ''' <summary>
        ''' Callsign and flight number tooltip.
        ''' </summary>
        Public Property tt_config_fs_label_fltnum As String
            Get
                Return _tt_config_fs_label_fltnum
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_fltnum = value
                OnPropertyChanged("tt_config_fs_label_fltnum")
            End Set
        End Property

        Public Property tt_config_fs_label_plan As String
            Get
                Return _tt_config_fs_label_plan
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_plan = value
                OnPropertyChanged("tt_config_fs_label_plan")
            End Set
        End Property

        ''' <summary>
        ''' Tooltip for the AI labels option.
        ''' </summary>
        Public Property tt_config_fs_label_ai As String
            Get
                Return _tt_config_fs_label_ai
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_ai = value
                OnPropertyChanged("tt_config_fs_label_ai")
            End Set
        End Property

        Public Property tt_config_fs_label_own As String
            Get
                Return _tt_config_fs_label_own
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_own = value
                OnPropertyChanged("tt_config_fs_label_own")
            End Set
        End Property


        Public Property tt_config_fs_label_color As String
            Get
                Return _tt_config_fs_label_color
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_color = value
                OnPropertyChanged("tt_config_fs_label_color")
            End Set
        End Property


        ''' <summary>
        ''' Pairs with config_fltsim_label_delay.
        ''' </summary>
        Public Property tt_config_fs_label_interval As String
            Get
                Return _tt_config_fs_label_interval
            End Get
            Set(ByVal value As String)
                _tt_config_fs_label_interval = value
                OnPropertyChanged("tt_config_fs_label_interval")
            End Set
        End Property

        ''' <summary>
        ''' Holds {fs}; no key combination is stored.
        ''' </summary>
        Public Property tt_config_traffic_key As String
            Get
                Return _tt_config_traffic_key
            End Get
            Set(ByVal value As String)
                _tt_config_traffic_key = value
                OnPropertyChanged("tt_config_traffic_key")
            End Set
        End Property

        ''' <summary>
        ''' States that zero disables the frame rate check.
        ''' </summary>
        Public Property tt_config_traffic_slider_framerate As String
            Get
                Return _tt_config_traffic_slider_framerate
            End Get
            Set(ByVal value As String)
                _tt_config_traffic_slider_framerate = value
                OnPropertyChanged("tt_config_traffic_slider_framerate")
            End Set
        End Property

        Public Property tt_config_traffic_slider_alt As String
            Get
                Return _tt_config_traffic_slider_alt
            End Get
            Set(ByVal value As String)
                _tt_config_traffic_slider_alt = value
                OnPropertyChanged("tt_config_traffic_slider_alt")
            End Set
        End Property


        Public Property tt_config_traffic_slider_dist As String
            Get
                Return _tt_config_traffic_slider_dist
            End Get
            Set(ByVal value As String)
                _tt_config_traffic_slider_dist = value
                OnPropertyChanged("tt_config_traffic_slider_dist")
            End Set
        End Property

        ''' <summary>
        ''' Holds {fs} at its end.
        ''' </summary>
        Public Property tt_config_traffic_slider_max As String
            Get
                Return _tt_config_traffic_slider_max
            End Get
            Set(ByVal value As String)
                _tt_config_traffic_slider_max = value
                OnPropertyChanged("tt_config_traffic_slider_max")
            End Set
        End Property

        ''' <summary>
        ''' Addon schedule tooltip.
        ''' </summary>
        Public Property tt_config_traffic_addon As String
            Get
                Return _tt_config_traffic_addon
            End Get
            Set(ByVal value As String)
                _tt_config_traffic_addon = value
                OnPropertyChanged("tt_config_traffic_addon")
            End Set
        End Property


        Public Property tt_config_install_set As String
            Get
                Return _tt_config_install_set
            End Get
            Set(ByVal value As String)
                _tt_config_install_set = value
                OnPropertyChanged("tt_config_install_set")
            End Set
        End Property

        ''' <summary>
        ''' Pairs with button_change.
        ''' </summary>
        Public Property tt_config_install_change As String
            Get
                Return _tt_config_install_change
            End Get
            Set(ByVal value As String)
                _tt_config_install_change = value
                OnPropertyChanged("tt_config_install_change")
            End Set
        End Property

        ' top bar btns
        Public Property tt_window_expand As String
            Get
                Return _tt_window_expand
            End Get
            Set(ByVal value As String)
                _tt_window_expand = value
                OnPropertyChanged("tt_window_expand")
            End Set
        End Property

        ''' <summary>
        ''' Window tooltip carrying the application name as plain text.
        ''' </summary>
        Public Property tt_window_hide As String
            Get
                Return _tt_window_hide
            End Get
            Set(ByVal value As String)
                _tt_window_hide = value
                OnPropertyChanged("tt_window_hide")
            End Set
        End Property


        Public Property tt_window_restore As String
            Get
                Return _tt_window_restore
            End Get
            Set(ByVal value As String)
                _tt_window_restore = value
                OnPropertyChanged("tt_window_restore")
            End Set
        End Property


        ''' <summary>
        ''' Last window tooltip.
        ''' </summary>
        Public Property tt_window_close As String
            Get
                Return _tt_window_close
            End Get
            Set(ByVal value As String)
                _tt_window_close = value
                OnPropertyChanged("tt_window_close")
            End Set
        End Property


        ''' <summary>
        ''' First help property; its title ends at the first {lf}{lf}.
        ''' </summary>
        Public Property help_config_traffic_shortcuts As String
            Get
                Return _help_config_traffic_shortcuts
            End Get
            Set(ByVal value As String)
                _help_config_traffic_shortcuts = value
                OnPropertyChanged("help_config_traffic_shortcuts")
            End Set
        End Property

        ''' <summary>
        ''' Help for spawn options; its frame rate paragraph repeats the zero rule.
        ''' </summary>
        Public Property help_config_traffic_spawn As String
            Get
                Return _help_config_traffic_spawn
            End Get
            Set(ByVal value As String)
                _help_config_traffic_spawn = value
                OnPropertyChanged("help_config_traffic_spawn")
            End Set
        End Property

        ''' <summary>
        ''' Help for addon schedules.
        ''' </summary>
        Public Property help_config_traffic_addon As String
            Get
                Return _help_config_traffic_addon
            End Get
            Set(ByVal value As String)
                _help_config_traffic_addon = value
                OnPropertyChanged("help_config_traffic_addon")
            End Set
        End Property


        ''' <summary>
        ''' The defaults of this entry, help_config_acft_simselect and help_dash_simselect are the
        ''' same text, but each is a separate element. Changing one leaves the other two as they
        ''' were.
        ''' </summary>
        Public Property help_config_install_simselect As String
            Get
                Return _help_config_install_simselect
            End Get
            Set(ByVal value As String)
                _help_config_install_simselect = value
                OnPropertyChanged("help_config_install_simselect")
            End Set
        End Property

        ''' <summary>
        ''' Installation help; refers to the SET and CHANGE buttons by name.
        ''' </summary>
        Public Property help_config_install As String
            Get
                Return _help_config_install
            End Get
            Set(ByVal value As String)
                _help_config_install = value
                OnPropertyChanged("help_config_install")
            End Set
        End Property


        ''' <summary>
        ''' Density help; the spawn rule is text only.
        ''' </summary>
        Public Property help_config_fs_density As String
            Get
                Return _help_config_fs_density
            End Get
            Set(ByVal value As String)
                _help_config_fs_density = value
                OnPropertyChanged("help_config_fs_density")
            End Set
        End Property

        ''' <summary>
        ''' Stored as plain text. The rule examples it contains are not used to build or check tail
        ''' numbers anywhere in this class.
        ''' </summary>
        Public Property help_config_fs_tail As String
            Get
                Return _help_config_fs_tail
            End Get
            Set(ByVal value As String)
                _help_config_fs_tail = value
                OnPropertyChanged("help_config_fs_tail")
            End Set
        End Property

        ''' <summary>
        ''' Contrail help.
        ''' </summary>
        Public Property help_config_fs_contrail As String
            Get
                Return _help_config_fs_contrail
            End Get
            Set(ByVal value As String)
                _help_config_fs_contrail = value
                OnPropertyChanged("help_config_fs_contrail")
            End Set
        End Property

        ''' <summary>
        ''' Label help.
        ''' </summary>
        Public Property help_config_fs_labels As String
            Get
                Return _help_config_fs_labels
            End Get
            Set(ByVal value As String)
                _help_config_fs_labels = value
                OnPropertyChanged("help_config_fs_labels")
            End Set
        End Property


        ''' <summary>
        ''' Same default as help_config_install_simselect and help_dash_simselect.
        ''' </summary>
        Public Property help_config_acft_simselect As String
            Get
                Return _help_config_acft_simselect
            End Get
            Set(ByVal value As String)
                _help_config_acft_simselect = value
                OnPropertyChanged("help_config_acft_simselect")
            End Set
        End Property


        Public Property help_config_acft_schedule As String
            Get
                Return _help_config_acft_schedule
            End Get
            Set(ByVal value As String)
                _help_config_acft_schedule = value
                OnPropertyChanged("help_config_acft_schedule")
            End Set
        End Property


        ''' <summary>
        ''' Quotes two button labels.
        ''' </summary>
        Public Property help_config_acft_aircraft As String
            Get
                Return _help_config_acft_aircraft
            End Get
            Set(ByVal value As String)
                _help_config_acft_aircraft = value
                OnPropertyChanged("help_config_acft_aircraft")
            End Set
        End Property


        ''' <summary>
        ''' The text states that percentages must total 100. This class stores the text only and
        ''' checks no percentages.
        ''' </summary>
        Public Property help_config_acft_repaint As String
            Get
                Return _help_config_acft_repaint
            End Get
            Set(ByVal value As String)
                _help_config_acft_repaint = value
                OnPropertyChanged("help_config_acft_repaint")
            End Set
        End Property

        ''' <summary>
        ''' Refers to the Start Simulation button.
        ''' </summary>
        Public Property help_sim_setup_time As String
            Get
                Return _help_sim_setup_time
            End Get
            Set(ByVal value As String)
                _help_sim_setup_time = value
                OnPropertyChanged("help_sim_setup_time")
            End Set
        End Property

        ''' <summary>
        ''' Time format help.
        ''' </summary>
        Public Property help_sim_setup_timeoption As String
            Get
                Return _help_sim_setup_timeoption
            End Get
            Set(ByVal value As String)
                _help_sim_setup_timeoption = value
                OnPropertyChanged("help_sim_setup_timeoption")
            End Set
        End Property

        ''' <summary>
        ''' Location help.
        ''' </summary>
        Public Property help_sim_setup_location As String
            Get
                Return _help_sim_setup_location
            End Get
            Set(ByVal value As String)
                _help_sim_setup_location = value
                OnPropertyChanged("help_sim_setup_location")
            End Set
        End Property


        ''' <summary>
        ''' The count of four drawing options written in this text matches the four
        ''' sim_setup_drawing entries from night to labels. Keep them in step.
        ''' </summary>
        Public Property help_sim_setup_presets As String
            Get
                Return _help_sim_setup_presets
            End Get
            Set(ByVal value As String)
                _help_sim_setup_presets = value
                OnPropertyChanged("help_sim_setup_presets")
            End Set
        End Property


        ''' <summary>
        ''' Holds {fs} four times.
        ''' </summary>
        Public Property help_sim_setup_traffic As String
            Get
                Return _help_sim_setup_traffic
            End Get
            Set(ByVal value As String)
                _help_sim_setup_traffic = value
                OnPropertyChanged("help_sim_setup_traffic")
            End Set
        End Property


        Public Property help_sim_setup_board As String
            Get
                Return _help_sim_setup_board
            End Get
            Set(ByVal value As String)
                _help_sim_setup_board = value
                OnPropertyChanged("help_sim_setup_board")
            End Set
        End Property


        ''' <summary>
        ''' Board option help; almost the same text as help_sim_setup_board.
        ''' </summary>
        Public Property help_sim_board_option As String
            Get
                Return _help_sim_board_option
            End Get
            Set(ByVal value As String)
                _help_sim_board_option = value
                OnPropertyChanged("help_sim_board_option")
            End Set
        End Property


        ''' <summary>
        ''' Flight count help.
        ''' </summary>
        Public Property help_sim_board_count As String
            Get
                Return _help_sim_board_count
            End Get
            Set(ByVal value As String)
                _help_sim_board_count = value
                OnPropertyChanged("help_sim_board_count")
            End Set
        End Property


        ''' <summary>
        ''' Board help describing column sorting.
        ''' </summary>
        Public Property help_sim_board_board As String
            Get
                Return _help_sim_board_board
            End Get
            Set(ByVal value As String)
                _help_sim_board_board = value
                OnPropertyChanged("help_sim_board_board")
            End Set
        End Property


        Public Property help_dash_simselect As String
            Get
                Return _help_dash_simselect
            End Get
            Set(ByVal value As String)
                _help_dash_simselect = value
                OnPropertyChanged("help_dash_simselect")
            End Set
        End Property


        ''' <summary>
        ''' Fleet dashboard help, ending with the Modify sentence.
        ''' </summary>
        Public Property help_dash_fleet As String
            Get
                Return _help_dash_fleet
            End Get
            Set(ByVal value As String)
                _help_dash_fleet = value
                OnPropertyChanged("help_dash_fleet")
            End Set
        End Property


        Public Property help_dash_limit As String
            Get
                Return _help_dash_limit
            End Get
            Set(ByVal value As String)
                _help_dash_limit = value
                OnPropertyChanged("help_dash_limit")
            End Set
        End Property


        ''' <summary>
        ''' {fs} appears in the title as well as the body.
        ''' </summary>
        Public Property help_dash_fs As String
            Get
                Return _help_dash_fs
            End Get
            Set(ByVal value As String)
                _help_dash_fs = value
                OnPropertyChanged("help_dash_fs")
            End Set
        End Property


        ''' <summary>
        ''' Spawn dashboard help.
        ''' </summary>
        Public Property help_dash_spawn As String
            Get
                Return _help_dash_spawn
            End Get
            Set(ByVal value As String)
                _help_dash_spawn = value
                OnPropertyChanged("help_dash_spawn")
            End Set
        End Property


        ''' <summary>
        ''' Last help property.
        ''' </summary>
        Public Property help_dash_db As String
            Get
                Return _help_dash_db
            End Get
            Set(ByVal value As String)
                _help_dash_db = value
                OnPropertyChanged("help_dash_db")
            End Set
        End Property

        ''' <summary>
        ''' The ten lbl_ entries, from manufacturer through plan, run parallel in count and order to
        ''' the ten config_fltsim_label_ entries from manufacturer through plan. Each is translated
        ''' and saved on its own.
        ''' </summary>
        Public Property lbl_manufacturer As String
            Get
                Return _lbl_manufacturer
            End Get
            Set(ByVal value As String)
                _lbl_manufacturer = value
                OnPropertyChanged("lbl_manufacturer")
            End Set
        End Property


        ''' <summary>
        ''' Pairs with config_fltsim_label_type.
        ''' </summary>
        Public Property lbl_model As String
            Get
                Return _lbl_model
            End Get
            Set(ByVal value As String)
                _lbl_model = value
                OnPropertyChanged("lbl_model")
            End Set
        End Property


        Public Property lbl_tail As String
            Get
                Return _lbl_tail
            End Get
            Set(ByVal value As String)
                _lbl_tail = value
                OnPropertyChanged("lbl_tail")
            End Set
        End Property


        Public Property lbl_distance As String
            Get
                Return _lbl_distance
            End Get
            Set(ByVal value As String)
                _lbl_distance = value
                OnPropertyChanged("lbl_distance")
            End Set
        End Property


        Public Property lbl_altitude As String
            Get
                Return _lbl_altitude
            End Get
            Set(ByVal value As String)
                _lbl_altitude = value
                OnPropertyChanged("lbl_altitude")
            End Set
        End Property


        Public Property lbl_airspeed As String
            Get
                Return _lbl_airspeed
            End Get
            Set(ByVal value As String)
                _lbl_airspeed = value
                OnPropertyChanged("lbl_airspeed")
            End Set
        End Property


        ''' <summary>
        ''' Pairs with config_fltsim_label_heading.
        ''' </summary>
        Public Property lbl_heading As String
            Get
                Return _lbl_heading
            End Get
            Set(ByVal value As String)
                _lbl_heading = value
                OnPropertyChanged("lbl_heading")
            End Set
        End Property


        Public Property lbl_callsign As String
            Get
                Return _lbl_callsign
            End Get
            Set(ByVal value As String)
                _lbl_callsign = value
                OnPropertyChanged("lbl_callsign")
            End Set
        End Property


        ''' <summary>
        ''' Short form of config_fltsim_label_fltnum.
        ''' </summary>
        Public Property lbl_fltnum As String
            Get
                Return _lbl_fltnum
            End Get
            Set(ByVal value As String)
                _lbl_fltnum = value
                OnPropertyChanged("lbl_fltnum")
            End Set
        End Property


        ''' <summary>
        ''' Last property of the class. A new entry added after it needs a field, a property and a
        ''' Clone line.
        ''' </summary>
        Public Property lbl_plan As String
            Get
                Return _lbl_plan
            End Get
            Set(ByVal value As String)
                _lbl_plan = value
                OnPropertyChanged("lbl_plan")
            End Set
        End Property


    End Class


End Namespace
