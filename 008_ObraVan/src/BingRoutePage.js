// Map page of the Smart Routes control (BingAjaxControl). The control calls the functions below; the page calls
// back through the bound object "smartRoutes": LoadTestResponse, JSSetSessionKey, ReceiveMsg, DirectionsUpdated,
// ShowJSError, LogJSMsg.
var bingKey = '/*bingkey*/';
var arrows = { right: '/*right_arrow*/', left: '/*left_arrow*/' };
var map = null, routeLayer = null, directionsManager = null, showingDirections = false, routes = [];

function host(method) {
    var args = Array.prototype.slice.call(arguments, 1);
    try { if (window.smartRoutes && smartRoutes[method]) { smartRoutes[method].apply(smartRoutes, args); } } catch (e) { }
}
function fail(method, e) { host('ShowJSError', method, (e && e.message) ? e.message : String(e)); }

function mapScriptLoaded() {
    try {
        map = new Microsoft.Maps.Map('#map', { credentials: bingKey, showDashboard: true });
        routeLayer = new Microsoft.Maps.Layer();
        map.layers.insert(routeLayer);
        map.getCredentials(function (sessionKey) { host('JSSetSessionKey', sessionKey); });
        document.getElementById('status').innerText = '';
        host('ReceiveMsg', 0);
        host('LoadTestResponse', 'true');
    } catch (e) { fail('mapScriptLoaded', e); }
}

function start() {
    if (window.CefSharp && CefSharp.BindObjectAsync) { CefSharp.BindObjectAsync('smartRoutes'); }
}
start();

function testIfPageIsLoaded() { host('LoadTestResponse', map !== null ? 'true' : 'false'); }

function initShowingDirections(flag) { showingDirections = (flag === '1'); }

// ColorList's colours are RGB values with no alpha ("a":0): drawn opaque.
function toColor(json) { var c = JSON.parse(json); return new Microsoft.Maps.Color(c.a || 1, c.r, c.g, c.b); }

function letters(i) { var s = ''; i += 1; while (i > 0) { var m = (i - 1) % 26; s = String.fromCharCode(65 + m) + s; i = Math.floor((i - 1) / 26); } return s; }

function drawRoute(stopsJson, color, routePointsJson, highlight) {
    var stops = JSON.parse(stopsJson), locs = [];
    for (var i = 0; i < stops.length; i++) {
        var loc = new Microsoft.Maps.Location(stops[i].lat, stops[i].lon);
        locs.push(loc);
        var pin = new Microsoft.Maps.Pushpin(loc, { text: letters(i), title: stops[i].nm, color: color });
        routeLayer.add(pin);
    }
    var path = locs;
    if (routePointsJson) {
        var pts = JSON.parse(routePointsJson);
        path = pts.map(function (p) { return new Microsoft.Maps.Location(p.lat, p.lon); });
    }
    if (path.length > 1) { routeLayer.add(new Microsoft.Maps.Polyline(path, { strokeColor: color, strokeThickness: highlight ? 6 : 3 })); }
    return locs;
}

function fit(locs) { if (locs.length > 0) { map.setView({ bounds: Microsoft.Maps.LocationRect.fromLocations(locs), padding: 40 }); } }

function showStops(stopsJson, routePointsJson) {
    try {
        routeLayer.clear();
        var locs = drawRoute(stopsJson, 'blue', routePointsJson, false);
        fit(locs);
        if (showingDirections) { directionsFor(JSON.parse(stopsJson)); } else { host('DirectionsUpdated', 'true'); }
    } catch (e) { fail('showStops', e); }
}

function updateRoute(idx, colorJson, stopsJson, routePointsJson) {
    try {
        routeLayer.clear();
        fit(drawRoute(stopsJson, toColor(colorJson), routePointsJson, true));
        host('DirectionsUpdated', 'true');
    } catch (e) { fail('updateRoute', e); }
}

function beginRoutes() { routes = []; if (routeLayer) { routeLayer.clear(); } }

function pushRoute(idx, isSelected, colorJson, stopsJson, routePointsJson) {
    try { routes = routes.concat(drawRoute(stopsJson, toColor(colorJson), routePointsJson, isSelected === 1)); } catch (e) { fail('pushRoute', e); }
}

function finishRoutes() { try { fit(routes); host('DirectionsUpdated', 'true'); } catch (e) { fail('finishRoutes', e); } }

function directionsFor(stops) {
    Microsoft.Maps.loadModule('Microsoft.Maps.Directions', function () {
        try {
            if (!directionsManager) {
                directionsManager = new Microsoft.Maps.Directions.DirectionsManager(map);
                Microsoft.Maps.Events.addHandler(directionsManager, 'directionsUpdated', function () { host('DirectionsUpdated', 'true'); });
                Microsoft.Maps.Events.addHandler(directionsManager, 'directionsError', function (e) { fail('directions', e); });
            }
            directionsManager.clearAll();
            stops.forEach(function (s) { directionsManager.addWaypoint(new Microsoft.Maps.Directions.Waypoint({ address: s.nm, location: new Microsoft.Maps.Location(s.lat, s.lon) })); });
            directionsManager.setRenderOptions({ itineraryContainer: document.getElementById('itinerary') });
            directionsManager.calculateDirections();
        } catch (e) { fail('directionsFor', e); }
    });
}

function showDirections(flag) {
    document.getElementById('directionsPane').className = (flag === '1') ? 'shown' : '';
}

function toggleDirections() {
    var it = document.getElementById('itinerary'), img = document.getElementById('directionsToggle');
    var collapsed = it.className === 'collapsed';
    it.className = collapsed ? '' : 'collapsed';
    img.src = collapsed ? arrows.right : arrows.left;
}
